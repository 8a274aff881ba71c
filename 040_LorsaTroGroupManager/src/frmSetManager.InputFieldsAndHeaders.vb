' Manages the worksheet names that mark input and output cells in the set workbook shown in
' wbView2, and keeps cell locking in line with those names and with form-control links.
' DefineAsInputField and UndefineAsInputField create or delete QDV_Input_ names and set cell
' colour and locking; CleanupInvalidReferences removes names whose reference broke.
' DefineAsInputField sets MustBeStored, which CheckConsistencyOfGroup reads when wbView1's
' selection moves to another group. ReInit rebuilds VarCols and, through FillInfoOnPositionTables,
' the column index fields that the group sheet code uses, including the ColRowID read by
' RefreshSets and the selection handler. The key overrides share the KeysDecimal flag so the
' numeric keypad decimal key types a comma when the decimal separator is a comma.
Imports MelneRia
Imports Ixdaza.CommonApi
Imports System.Drawing
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Shapes
Imports System.Windows.Forms
Imports QDAPI
Imports QDVUserAPI
Imports System.Linq
Imports Ixdaza.UserApi
Imports LorsaTro.Common
Imports Ixdaza.Macro

Imports Colors = SpreadsheetGear.Drawing.Color
Imports QDAPI.clUnits
Imports QDAPI.clGlobalization
Imports System.Collections.Generic
Imports LorsaTro.Data
Imports System.Collections

Partial Public Class frmSetManager
    Inherits System.Windows.Forms.Form
    Implements MelneRia.IEditColumns
    Implements MelneRia.IMultipleSets
    Implements QDVUserAPI.IExecutionContextProvider


    ''' <summary>
    ''' Broken names are first gathered into a separate list and deleted afterwards, so the Names
    ''' collection is not changed while it is being enumerated.
    ''' </summary>
    Private Sub CleanupInvalidReferences()
        Dim names As New List(Of IName)
        For Each nm As IName In wbView2.ActiveWorkbook.Names()
            If nm IsNot Nothing Then
                If nm.Name.StartsWith("QDV_Input_") OrElse nm.Name.StartsWith("QDV_Output_") Then
                    If nm.RefersTo.Contains("#REF!") Then
                        names.Add(nm)
                    End If
                End If
            End If
        Next

        For Each nm As IName In names
            nm.Delete()
        Next
    End Sub

    ''' <summary>
    ''' Gives each cell in Range its own workbook name: prefix plus a number, referring to the
    ''' cell's absolute address. Cells that already have a name with this prefix are skipped.
    ''' Numbering continues after the highest numeric suffix found: with QDV_Input_3 and QDV_Input_7
    ''' present, new cells become QDV_Input_8, QDV_Input_9 and so on. With an empty prefix no names
    ''' are read or created, but the cells are still coloured and unlocked.
    ''' </summary>
    Private Sub DefineAsInputField(ByVal Range As IRange, ByVal prefix As String)
        Dim TempName As IName
        Dim KeyIndex As Integer = 0
        Dim CellCount As Long = 0
        ' Cells are counted over every area of a multi-area selection. Above 10000 the method
        ' stops before changing anything.
        For Each rng As IRange In Range.Areas
            CellCount += rng.CellCount()
        Next

        If CellCount > 10000 Then
            MsgBox(My.Resources.Resources.NumberOfInputFieldsLimitedTo1000, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Exit Sub
        End If

        ' TempCellList maps suffix to address and TestList maps address to suffix. TestList is the
        ' lookup that detects cells that are already named.
        Dim TempCellList As New Dictionary(Of String, String)
        Dim TestList As New Dictionary(Of String, String)

        If prefix <> "" Then
            For Each nm As IName In wbView2.ActiveWorkbook.Names()
                If nm IsNot Nothing Then
                    If nm.Name.StartsWith(prefix) Then
                        If Not nm.RefersTo.Contains("#REF!") Then
                            ' Dictionary.Add throws on a duplicate key, for example when two names
                            ' point to the same address. The message shows the suffix and the
                            ' address, and the loop goes on. An entry added to TempCellList before
                            ' the failure stays, and that name's suffix does not raise KeyIndex.
                            Try
                                ' Substring(1) drops the leading "=" of RefersTo, so the stored
                                ' address has the same form as the one built from each cell below.
                                TempCellList.Add(nm.Name.Substring(prefix.Length), nm.RefersTo.Substring(1))
                                TestList.Add(nm.RefersTo.Substring(1), nm.Name.Substring(prefix.Length))
                                If IsNumeric(nm.Name.Substring(prefix.Length)) Then
                                    KeyIndex = Math.Max(KeyIndex, CInt(nm.Name.Substring(prefix.Length)))
                                End If
                            Catch ex As Exception
                                MsgBox(nm.Name.Substring(prefix.Length) + "  /  " + nm.RefersTo.Substring(1))
                            End Try
                        End If
                    End If
                End If
            Next
            KeyIndex += 1
        End If

        For Each arearange As IRange In Range.Areas
            For Each InputRange As IRange In arearange.Cells
                ' The external address has the form [Book]Sheet!$A$1 or '[Book]Sheet 1'!$A$1.
                ' Cutting after "]" leaves Sheet 1'!$A$1, and a quote is put back in front when
                ' the sheet part was quoted, giving 'Sheet 1'!$A$1.
                Dim RefersTo As String = InputRange.GetAddress(True, True, ReferenceStyle.A1, True, Nothing)
                RefersTo = RefersTo.Substring(RefersTo.IndexOf("]") + 1)
                If RefersTo.Contains("'!") Then
                    RefersTo = "'" + RefersTo
                End If
                If Not TestList.ContainsKey(RefersTo) Then
                    ' The count includes the names that already existed plus those added in this
                    ' call, so the cap applies to the prefix as a whole.
                    If TempCellList.Count >= 10000 Then
                        MsgBox(My.Resources.Resources.NumberOfInputFieldsLimitedTo1000, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Exit Sub
                    End If
                    If prefix <> "" Then
                        TempName = wbView2.ActiveWorkbook.Names.Add(prefix + CStr(KeyIndex), "=" + RefersTo)
                    Else
                        TempName = Nothing
                    End If

                    ' A single cell being marked as input opens the naming dialog with the
                    ' generated name. Cancelling deletes the name just created and stops; TempName
                    ' is set here because the prefix is not empty.
                    If Range.Areas.Count = 1 And Range.CellCount = 1 And prefix = "QDV_Input_" Then

                        Dim frm = New MelneRia.frmNewName(prefix + CStr(KeyIndex), wbView2.ActiveWorkbook, frmNameManager.GetPrefixes(), prefix)
                        If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                            frm.Dispose()
                            MustBeStored = True
                        Else
                            frm.Dispose()
                            TempName.Delete()
                            Exit Sub
                        End If
                    End If

                    ' MustBeStored makes CheckConsistencyOfGroup run its checks even when it is
                    ' called with OnlyWhenChanged.
                    MustBeStored = True
                    ' Only cells with no fill get InputColor, so a colour the user chose is kept.
                    ' Unlocking lets the cell be edited when the sheet is protected.
                    If InputRange.Interior.Color.ToArgb() = SpreadsheetGear.Colors.Transparent.ToArgb() Then
                        InputRange.Interior.Color = InputColor
                    End If
                    InputRange.Locked = False

                    TempCellList.Add(KeyIndex, RefersTo)
                    KeyIndex += 1
                End If
            Next
        Next
    End Sub

    Private Sub UndefineAsInputFieldToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndefineAsInputFieldToolStripMenuItem.Click
        UndefineAsInputField(wbView2.RangeSelection(), False)
    End Sub

    ''' <summary>
    ''' With FormControl the range is only recoloured and locked, and no names are touched.
    ''' Otherwise every QDV_Input_ name whose range intersects Range is removed, and its whole
    ''' referenced range is reset, even cells outside the selection. The fill is cleared only if it
    ''' still equals InputColor.
    ''' </summary>
    Private Sub UndefineAsInputField(ByVal Range As IRange, ByVal FormControl As Boolean)

        Dim color As SpreadsheetGear.Color

        If FormControl Then
            color = Range.Interior.Color
            If color.ToArgb = InputColor.ToArgb Then
                Range.Interior.Color = SpreadsheetGear.Colors.Transparent
            End If
            Range.Locked = True
        Else
            ' The names are copied to a list first because Name.Delete changes the collection
            ' being looped over.
            For Each Name As IName In wbView2.ActiveWorkbook.Names.Cast(Of IName)().ToList()
                If Name IsNot Nothing Then
                    If Name.Name.StartsWith("QDV_Input_") Then
                        If Name.RefersToRange IsNot Nothing Then
                            If Name.RefersToRange.Intersect(Range) IsNot Nothing Then
                                color = Name.RefersToRange.Interior.Color
                                If color.ToArgb = InputColor.ToArgb Then
                                    Name.RefersToRange.Interior.Color = SpreadsheetGear.Colors.Transparent
                                End If
                                Name.RefersToRange.Locked = True
                                Name.Delete()
                            End If
                        End If
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Assumes at least two worksheets: the first is taken as the article sheet and the second as
    ''' the data sheet. MaxRow2 is the used range's row count minus one.
    ''' </summary>
    Public Sub AdaptGlobalVariables()
        ArticleSheet = wbView2.ActiveWorkbook.Worksheets(0)
        ArticleValues = ArticleSheet
        DataSheet = wbView2.ActiveWorkbook.Worksheets(1)
        MaxRow2 = ArticleSheet.UsedRange.RowCount - 1
        ListOfSpinnerAndScrollControls = Utility.GetListOfSpinnerAndScrollControls(wbView2.ActiveWorkbook)
    End Sub

    ''' <summary>
    ''' Reads the RowID in column ColRowID of the target row, using -1 when the value is not
    ''' numeric. A move to another group runs the consistency check first, and a NOK result cancels
    ''' the selection change.
    ''' </summary>
    Private Sub wbView1_RangeSelectionChanging(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeSelectionChangingEventArgs) Handles wbView1.RangeSelectionChanging
        Dim NewID As Long = -1

        If GroupSheet.Cells(e.RangeSelection.Row, ColRowID) IsNot Nothing Then
            Dim CCRange As SpreadsheetGear.IRange = GroupSheet.Cells(e.RangeSelection.Row, ColRowID)
            NewID = CLng(IIf(IsNumeric(CCRange.Value), CCRange.Value, -1))
        End If
        If CurrentGroupID <> NewID Then
            If CheckConsistencyOfGroup(True, True, True) = ConsistencyResult.NOK Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' locks cells that are not used -> must be done for every set
    ''' </summary>
    ''' <returns>the consistency result</returns>
    Private Function CheckConsistencyOfGroup(ByVal OnlyWhenChanged As Boolean, ByVal ShowErrorMessages As Boolean, ByVal DiscardOption As Boolean) As ConsistencyResult

        ' Nothing to check when only changes matter and there are none: MustBeStored is false, and
        ' either there is no connector or it reports no changes.
        If OnlyWhenChanged AndAlso Not MustBeStored AndAlso (clMyGuiConnector2 Is Nothing OrElse Not clMyGuiConnector2.ChangesDone) Then
            Return ConsistencyResult.OK
        End If

        ' UsedCells collects the cells allowed to stay unlocked: every QDV_Input_ range, plus
        ' cells linked to form controls.
        Dim UsedCells As New List(Of IRange)
        Dim CellUnlocked As Boolean = False

        For Each nm As IName In wbView2.ActiveWorkbook.Names
            If (nm.Name.StartsWith("QDV_Input_")) Then
                UsedCells.Add(nm.RefersToRange)
            End If
        Next

        Dim rng As IRange
        'get all cells that are linked to controls (scrollbar, spinner)
        For Each ws As IWorksheet In wbView2.ActiveWorkbook.Worksheets
            For Each Obj As IShape In ws.Shapes
                If Obj.Type = ShapeType.FormControl Then
                    ' The empty Case branches let check boxes, list boxes, scroll bars, spinners
                    ' and drop-downs reach GetLinkedCell. Any other control type, such as a
                    ' button, is skipped by Continue For.
                    Select Case Obj.FormControlType
                        Case FormControlType.CheckBox
                        Case FormControlType.ListBox
                        Case FormControlType.ScrollBar
                        Case FormControlType.Spinner
                        Case FormControlType.DropDown
                        Case Else
                            Continue For
                    End Select
                    rng = Utility.GetLinkedCell(Obj)
                    UsedCells.Add(rng)
                End If
            Next
        Next

        For Each Sht As IWorksheet In wbView2.ActiveWorkbook.Worksheets
            ' Index is zero-based, so the first two sheets (the article and data sheets) are never
            ' relocked.
            If Sht.Index > 1 Then
                Dim VisibleAreaName = Sht.Names("QDV_System_VisibleArea")
                If VisibleAreaName IsNot Nothing Then
                    If VisibleAreaName.RefersToRange IsNot Nothing Then
                        ' Only cells inside both the sheet's QDV_System_VisibleArea name and its
                        ' used range are checked. Sheets without that name are left as they are.
                        Dim FullRange As IRange = VisibleAreaName.RefersToRange.Intersect(Sht.UsedRange)
                        If FullRange IsNot Nothing Then
                            For Each crng As IRange In FullRange.Cells
                                If Not crng.Locked Then
                                    ' Any unlocked cell that is neither an input cell nor a linked
                                    ' cell is locked again. CellUnlocked records that such a
                                    ' relock happened, and that drives the warning.
                                    If Not UsedCells.Contains(crng) Then
                                        crng.Locked = True
                                        CellUnlocked = True
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Next

        If CellUnlocked And ShowErrorMessages Then
            MsgBox(String.Format(My.Resources.Resources.SomeCellsWereLocked, Chr(13) + Chr(10)), vbExclamation, My.Resources.Resources.General_Warning)
        End If

        ' The result is OK on every path here; relocking cells only triggers the message.
        Return ConsistencyResult.OK
    End Function

    ''' <summary>
    ''' When the decimal separator is a comma, the keypad decimal key is passed on as the comma key,
    ''' with Ctrl kept. KeysDecimal remembers the swap so that OnKeyUp and OnKeyPress translate the
    ''' same keystroke.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        If e.KeyCode = Keys.Decimal And Common.DecimalSeparator = "," Then
            Dim newEvent As System.Windows.Forms.KeyEventArgs

            'to make Ctrl+. and Ctrl+, work in gridview of the sheet when Ctrl is pressed
            If e.Control Then
                newEvent = New System.Windows.Forms.KeyEventArgs(Keys.Control Or Keys.Oemcomma)
            Else
                newEvent = New System.Windows.Forms.KeyEventArgs(Keys.Oemcomma)
            End If
            KeysDecimal = True
            MyBase.OnKeyDown(newEvent)
            Exit Sub
        End If
        KeysDecimal = False
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' The key-up is swapped only when the matching key-down was swapped, so the up and down
        ' events stay paired.
        If e.KeyCode = Keys.Decimal And KeysDecimal Then
            Dim newEvent As System.Windows.Forms.KeyEventArgs

            'to make Ctrl+. and Ctrl+, work in gridview of the sheet when Ctrl is pressed
            If e.Control Then
                newEvent = New System.Windows.Forms.KeyEventArgs(Keys.Control Or Keys.Oemcomma)
            Else
                newEvent = New System.Windows.Forms.KeyEventArgs(Keys.Oemcomma)
            End If
            MyBase.OnKeyUp(newEvent)
            Exit Sub
        End If
        MyBase.OnKeyUp(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' The keypad decimal key produces "."; while the flag is set it is typed as "," to match
        ' the swapped key events.
        If e.KeyChar = "." And KeysDecimal Then
            e.KeyChar = ","
        End If

        ' In the group grid, Enter or Space toggles the selection of the active row. This does not
        ' happen in KeepDepths mode, or while the filter combo or the input box has focus; the key
        ' is then marked handled.
        If CurrentViewMode <> ViewMode.KeepDepths AndAlso LastFocusedWbView Is wbView1 AndAlso (AscW(e.KeyChar) = Keys.Enter OrElse AscW(e.KeyChar) = Keys.Space) AndAlso Not cmbFilter.Focused AndAlso Not txtInput.Focused Then
            SelectOrUnselectGroup(wbView1.ActiveCell().Row(), False)
            e.Handled = True
        End If

        MyBase.OnKeyPress(e)
    End Sub

    ''' <summary>
    ''' The RowID of the active row is read before reloading, because reloading and sorting can move
    ''' rows. ShowRow then brings the same group back into view.
    ''' </summary>
    Public Sub RefreshSets()
        Dim CurrentGroup As ULong = CULng(GroupSheet.Cells(wbView1.ActiveCell().Row, ColRowID).Value)

        CancelSelection()
        LoadListOfSets(-1, True)
        SortGroups()
        ShowRow(CurrentGroup)
    End Sub

    ''' <summary>
    ''' The sheet menu items forward to clMyGuiConnector2. The Move and Visible Area items call its
    ''' Executed handlers with no sender and no arguments.
    ''' </summary>
    Private Sub InsertSheetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsertSheetToolStripMenuItem.Click
        clMyGuiConnector2.InsertSheet()

    End Sub

    Private Sub RenameSheetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RenameSheetToolStripMenuItem.Click
        clMyGuiConnector2.RenameSheet()

    End Sub

    Private Sub MoveSheetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveSheetToolStripMenuItem.Click
        clMyGuiConnector2.MoveSheet_Executed(Nothing, Nothing)

    End Sub

    Private Sub DeleteSheetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteSheetToolStripMenuItem.Click
        clMyGuiConnector2.DeleteSheet()

    End Sub

    Private Sub SetVisibleAreaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetVisibleAreaToolStripMenuItem.Click
        clMyGuiConnector2.SetVisibleArea_Executed(Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' Rebuilds the group sheet header. Row 0 holds the parent names and row 1 the field names.
    ''' Columns 0 to 300 are hidden first, and then only defined visible columns are shown again.
    ''' Columns with PositionOfField from 1 to 200 get width, format, colours and validation lists.
    ''' System columns with SystemPositionOfField from 101 to 299 get only their ColumnId in row 1
    ''' and stay hidden.
    ''' </summary>
    Private Sub FillColumnHeaders()

        ValidationListSets = New SortedList(Of Integer, List(Of String))

        Dim wbk As IWorkbook = GroupSheet.Workbook
        Dim ws As IWorksheet = GroupSheet
        Dim vals As IValues = GroupValues

        Dim r0 As Integer = 0 'level2 row number

        Dim r As Integer = 1 'level1 row number
        ' maxPos ends as the smallest system column position and maxSysPos as the largest.
        Dim maxPos As Integer = 1000
        Dim maxSysPos As Integer
        ws.WindowInfo.DisplayZeros = False
        ws.WindowInfo.DisplayGridlines = False


        Dim CellRange As IRange = ws.Cells(0, 0, 0, 300)

        CellRange.EntireColumn.Hidden = True   'prevents appearance noise
        CommonUtility.SafeUnMergeRange(CellRange)

        ws.Cells(0, 0).EntireColumn.Hidden = False 'individual selection column

        WbkViewUtility.AdaptMinutesRows(CellRange, ws.WindowInfo.DisplayGridlines, "Calibri", 10)
        ' Clears columns 201 to 400, where action buttons are kept.
        ws.Cells(0, 100 + 100 + 1, 0, 200 + 200).EntireColumn.ClearContents() 'delete action buttons

        For Each cd As ColumnDefiner In VarCols.Values

            If cd.PositionOfField > 0 Then
                'setting of additional header row -> not visible in MinuteSheets but visible in added sheets

                If cd.PositionOfField <= 200 Then
                    If cd.get_ParentNameL("") <> "" Then
                        vals.SetText(r0, cd.PositionOfField, cd.get_ParentNameL(""))
                    End If
                    vals.SetText(r, cd.PositionOfField, cd.get_ShownFieldNameL(""))   'quick set of column header
                    With ws.Cells(0, cd.PositionOfField)
                        .ColumnWidth = cd.Width
                        ' Visible = 1 shows the column and AllowEntry = 1 leaves it editable; any
                        ' other value hides or locks it.
                        .EntireColumn.Hidden = IIf(cd.Visible = 1, False, True)
                        .EntireColumn.Locked = IIf(cd.AllowEntry = 1, False, True)
                        With ws.Cells(0, cd.PositionOfField, 0, cd.PositionOfField).EntireColumn
                            .WrapText = Not cd.DoNotWordWrap
                            .HorizontalAlignment = cd.HAlign
                            .VerticalAlignment = cd.VAlign
                            .NumberFormat = clGlobalization.FormatNumberToGlobal(cd.FieldFormat, cd.NumberFormat)

                            ' A white background is stored as no fill, so the column keeps the
                            ' default look.
                            If cd.BackColor = System.Drawing.Color.White Then
                                .Interior.Color = SpreadsheetGear.Colors.Transparent
                            Else
                                .Interior.Color = Colors.GetSpreadsheetGearColor(cd.BackColor)
                            End If
                            .Font.Color = Colors.GetSpreadsheetGearColor(cd.ForeColor)

                            ' ValidationListSets is keyed by column position. A KeepDepths column
                            ' that also has list-box data would call Add twice for the same key,
                            ' and SortedList throws on a duplicate key.
                            If cd.ColumnId = "KeepDepths" Then
                                Dim list As New List(Of String)
                                list.Add("Y")
                                list.Add("N")
                                ValidationListSets.Add(cd.PositionOfField, list)
                            End If

                            If cd.ListBox = 1 And cd.ListBoxData <> "" Then
                                ' ListBoxData is split on "|", and a blank entry is put first when
                                ' none exists, so "A|B" becomes "", "A", "B". Numeric lists are
                                ' first converted to the global number format, and units are
                                ' adapted.
                                Dim newList As List(Of String) = cd.ListBoxData.Split("|").ToList()
                                If cd.FieldFormat = FieldFormat.Numeric Then
                                    FormatNumbersFromListToGlobal(newList)
                                End If
                                Common.AdaptListWithUnits(newList)

                                If Not newList.Contains("") Then
                                    newList.Insert(0, "")
                                End If

                                ValidationListSets.Add(cd.PositionOfField, newList)
                            End If

                        End With
                    End With
                End If
            ElseIf cd.SystemPositionOfField > 100 And cd.SystemPositionOfField < 300 Then
                'setting of additional header row -> not visible in MinuteSheets but visible in added sheets
                vals.SetText(r, cd.SystemPositionOfField, cd.ColumnId)
                If cd.SystemPositionOfField < maxPos Then
                    maxPos = cd.SystemPositionOfField
                End If
                If cd.SystemPositionOfField > maxSysPos Then
                    maxSysPos = cd.SystemPositionOfField
                End If
            End If
        Next

        Me.wbView1.ValidationList = MyWorkbookView.ConvertToValidationListInfos(ValidationListSets)


        'Merging above system columns towards logical columns
        WbkViewUtility.MergeHeaderFields(wbView1, ws, 0, 1, Maxcol, Nothing, Nothing, True)
        ' After merging, the header rows are styled up to Maxcol. Column 0 is then restyled as the
        ' selection column: visible, width 4, centred, a medium black right border, contents
        ' cleared.
        WbkViewUtility.AdaptMinutesHeader(ws, r0, r, Maxcol)
        WbkViewUtility.AdaptSelectionColumn(ws, 0, 0, True)
        ws.Cells(0, 0).EntireColumn.Hidden = False
        ' Gives the whole column the fill of its top cell.
        ws.Cells(0, 0).EntireColumn.Interior.Color = ws.Cells(0, 0).Interior.Color
        ws.Cells(0, 0).EntireColumn.Cells.Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.Medium
        ws.Cells(0, 0).EntireColumn.Cells.Borders(BordersIndex.EdgeRight).Color = SpreadsheetGear.Colors.Black
        ws.Cells(0, 0).EntireColumn.ColumnWidth = 4
        ws.Cells(0, 0).EntireColumn.HorizontalAlignment = HAlign.Center
        ws.Cells(0, 0).EntireColumn.VerticalAlignment = VAlign.Center
        ws.Cells(0, 0).EntireColumn.ClearContents()

    End Sub
    ''' <summary>
    ''' AndAlso binds tighter than OrElse. So the method returns when VarInfoOnPosition is Nothing,
    ''' or when neither forced nor ReinitFlag is set and the tables are already filled. Language
    ''' columns are adapted, except in KeepDepths mode, before FillInfoOnPositionTables reads
    ''' VarCols.
    ''' </summary>
    Friend Sub ReInit(Optional ByVal forced As Boolean = False)
        If VarInfoOnPosition Is Nothing OrElse Not (forced Or ReinitFlag) AndAlso VarInfoOnPosition.Count <> 0 Then
            Return
        End If
        VarCols = GetColumnDefinitionMap()
        FillLanguageComboBox(MySettings.LanguageCode)

        If _CurrentViewMode <> ViewMode.KeepDepths Then
            DatabaseLanguage.AdaptLanguageColumns(VarCols, DatabaseLanguage.GetLangCode(cmbLanguages))
        End If

        FillInfoOnPositionTables()
        ReinitFlag = False
    End Sub

    ''' <summary>
    ''' Fills the position-to-ColumnId map and the column index fields from VarCols. A visible
    ''' position takes precedence over a system position. A known ColumnId with neither position
    ''' gets index -1. FirstVisibleColumn starts at 200 and Maxcol at 0: with visible positions 3, 5
    ''' and 9 they end as 3 and 9. Any exception, such as a failing Add, is reported, and the
    ''' remaining definitions are not processed.
    ''' </summary>
    Private Sub FillInfoOnPositionTables()
        Try
            VarInfoOnPosition.Clear()

            FirstVisibleColumn = 200
            Me.Maxcol = 0
            For i = 0 To VarCols.Count - 1
                Dim cd As ColumnDefiner = VarCols.Values(i)
                Dim colindex As Integer = -1
                If cd.PositionOfField > 0 Then
                    VarInfoOnPosition.Add(cd.PositionOfField, cd.ColumnId)

                    FirstVisibleColumn = Math.Min(FirstVisibleColumn, cd.PositionOfField)
                    Me.Maxcol = Math.Max(Me.Maxcol, cd.PositionOfField)
                    colindex = cd.PositionOfField
                ElseIf cd.SystemPositionOfField > 0 Then
                    VarInfoOnPosition.Add(cd.SystemPositionOfField, cd.ColumnId)

                    colindex = cd.SystemPositionOfField
                End If
                Select Case cd.ColumnId
                    Case "RowID"
                        ColRowID = colindex
                    Case "Description"
                        ColDescription = colindex
                    Case "Reference"
                        ColReference = colindex
                    Case "Manufacturer"
                        ColManufacturer = colindex
                    Case "Family"
                        ColFamily = colindex
                    Case "UserDefinedField"
                        ColUserField = colindex
                    Case "Quantity"
                        ColQuantity = colindex
                    Case "KeepDepths"
                        ColKeepDepth = colindex
                    Case "EmbeddedWord"
                        ColWord = colindex
                    Case "EmbeddedExcel"
                        ColExcel = colindex
                End Select
            Next

        Catch Ex As Exception
            Utility.MyError(Ex, True)

        End Try

    End Sub

End Class
