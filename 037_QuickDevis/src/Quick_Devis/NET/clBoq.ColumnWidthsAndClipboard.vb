' Manages column widths and clipboard commands for the bill-of-quantities grid, which shows a
' condensed sheet on tab 0 and an expanded sheet on tab 1. Widths are set from a dialog or by
' dragging headings in a column-width mode, then ColumnsWidthStore saves them as a ";"-separated
' string per tab inside an undo transaction. ColumnWidthMode, HiddenColumns and StoreIsBusy tie
' that flow together: the dialog turns the mode on, RangeChanged reacts to drags, and the store
' re-hides the remembered columns. Cut, Paste and PasteSpecial first check the selection with
' IsPasteAbleArea and the context helpers, then hand the data object to pasteObject.
Imports QDAPI
Imports MelneRia
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Windows.Forms

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands

    Friend Function PasteOnSameLevelAllowed() As Boolean        'also allowed after selecting a line and copy/cut (not multiselect)
        ' True only for a line-before-construction context (project or normal) when the selected
        ' tree node is not the root node Nodes(0); every other context refuses.
        Select Case GetContext2()
            Case Common.Context.ProjectLineBeforeConstruction, Common.Context.LineBeforeConstruction
                If frmEstimate.TreeView1.SelectedNode Is frmEstimate.TreeView1.Nodes(0) Then
                    Return False
                End If
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Function GetRangeType() As TypeOfRange

        Dim Range As IRange
        Range = wbView.RangeSelection

        Dim Area As Integer
        ' Looks for the first area that starts below the header rows, which means past row 1 on
        ' tab 0 and past row 11 on tab 1. If no area does, the For loop ends with Area equal to
        ' AreaCount.
        For Area = 0 To Range.AreaCount - 1
            If Range.Areas(Area).Row > If(wbView.ActiveTabIndex = 0, 1, 11) Then
                Exit For
            End If
        Next
        ' Example: on tab 1, one area starting at row 5 in column 3 leaves Area = 1 = AreaCount,
        ' so it counts as a column (heading) selection. A selection anchored at A1 is also treated
        ' as columns.
        If Area >= Range.AreaCount And Range.Column > 0 AndAlso Not Range.IsEntireRows Then
            GetRangeType = TypeOfRange.Columns
        ElseIf Range.Column = 0 And Range.Row = 0 Then
            GetRangeType = TypeOfRange.Columns
        ElseIf Range.CellCount = 1 Then
            GetRangeType = TypeOfRange.CellInBoQ
        Else
            GetRangeType = TypeOfRange.MultipleCells
        End If

    End Function

    Private Function RangeIsDescription(ByRef FirstEditableRow As Integer, AllDescColumns As Boolean, Optional range As IRange = Nothing) As Boolean
        'return if the range is is intersected with one or more rows that are editable as description (also dependant of user type)
        'firsteditablerow: 1st row that is editable that is intersecting with range. could be follower row or n+1 normal row (never 1st row)
        'all descColumns: fe in case of searching for original text: need to search in selected language + original text in normal text

        If range Is Nothing Then
            range = wbView.RangeSelection
        End If

        If range.Worksheet.Index = 0 Then
            Return False
        End If

        Dim RowsInfo As RowInfo = GetRowsInfo()
        ' Keeps only the rows between FirstRowInExpanded (12) and the used range's last row.
        ' Intersect gives Nothing when there is no overlap, and that case is refused below.
        range = range.Intersect(ExpandedWorksheet.Range(RowsInfo.FirstRowInExpanded, 0, RowsInfo.LastRowInExpanded, 0).EntireRow)

        If range Is Nothing OrElse range.AreaCount > 1 OrElse range.ColumnCount > 1 Then
            Return False
        End If

        ' And and Or do not short-circuit here. The test rejects any column other than ColumnDesc
        ' unless AllDescColumns is set and the column is one of the description-language columns.
        If range.Column <> ColumnDesc And (Not AllDescColumns Or Not ColumnDescLanguages.ContainsKey(range.Column)) Then
            Return False
        End If

        For row As Integer = range.Row To range.Row + range.RowCount - 1
            ' The lock is always read from the ColumnDesc cell of the row, even when a language
            ' column is selected. FirstEditableRow is written only when True is returned.
            If Not ExpandedWorksheet.Cells(row, ColumnDesc).Locked Then
                Select Case GetContext2(ExpandedWorksheet.Cells(row, ColumnDesc), , True)
                    Case Common.Context.LineBeforeConstruction, Common.Context.ProjectLineBeforeConstruction
                        FirstEditableRow = row
                        Return True
                    ' Row contexts (normal or copied, before or behind construction) only count
                    ' when AllInParentEnabled is on. Otherwise the loop goes on to the next row.
                    Case Common.Context.RowBeforeConstruction, Common.Context.RowBehindConstruction, Common.Context.CopiedRowBeforeConstruction, Common.Context.CopiedRowBehindConstruction
                        If frmEstimate.AllInParentEnabled Then
                            FirstEditableRow = row
                            Return True
                        End If
                End Select
            End If
        Next row

        Return False

    End Function

    Friend Sub ColumnWidth(Width As Double)

        'mimic excel: auto sets rowHeight
        frmEstimate.UnprotectBOQ()
        ' Sets the width through row 0 of each column in every selected area. Hidden columns are
        ' skipped, so they stay hidden.
        For Each Area In wbView.RangeSelection.Areas
            'necessary to get the columns from code-behind
            For Column As Integer = Area.Column To Area.Column + Area.ColumnCount - 1
                If Not Area.Worksheet.Cells(0, Column).EntireColumn.Hidden Then
                    Area.Worksheet.Cells(0, Column).ColumnWidth = Width
                End If
            Next

        Next
        frmEstimate.ProtectBOQ()

        ' forced makes the store run even when column-width mode is off.
        ColumnsWidthStore(True)

    End Sub
    Friend Sub ColumnWidth()

        Dim worksheet As IWorksheet
        ' The sheet follows WhereAmI: "A" gives the condensed sheet, anything else the expanded
        ' one.
        If frmEstimate.WhereAmI(False, False) = "A" Then
            worksheet = CondensedWorksheet
        Else
            worksheet = ExpandedWorksheet
        End If

        ' The dialog starts from the selection width. If any visible column (width > 0) differs
        ' from it, the start value becomes 0, so a mixed selection shows no common width.
        Dim SelectedColumnWidth As UShort
        SelectedColumnWidth = wbView.RangeSelection.ColumnWidth

        For Each Area As IRange In wbView.RangeSelection.Areas
            For Column As Integer = Area.Column To Area.Column + Area.ColumnCount - 1
                Dim ColumnWidth As UInt16 = worksheet.Cells(0, Column).ColumnWidth
                If ColumnWidth > 0 Then
                    If SelectedColumnWidth <> ColumnWidth Then
                        SelectedColumnWidth = 0
                    End If
                End If
            Next
        Next


        Dim FColumnWidth As New frmColumnWidth(True, 0, 1, 255)
        FColumnWidth.ColumnWidth = SelectedColumnWidth
        FColumnWidth.ShowDialog()
        ' The dialog result is a string. "OK" applies a numeric width, "Cancel" disposes and
        ' leaves early, and "Drag" enters column-width mode. Every path except "Cancel" reaches
        ' the Dispose at the end.
        Select Case FColumnWidth.result
            Case "OK"
                If IsNumeric(FColumnWidth.ColumnWidth) Then
                    ColumnWidth(FColumnWidth.ColumnWidth)
                End If
            Case "Cancel"
                FColumnWidth.Dispose()
                Exit Sub
            Case "Drag"
                If Not ColumnWidthMode Then
                    ' switch to columnheight mode: hide hidden columns: will be shown when ready
                    HiddenColumns = New List(Of Integer)

                    ' Remembers which selected columns are hidden before the headings are shown.
                    ' ColumnsWidthStore hides them again after each stored change.
                    For Each Area As IRange In wbView.RangeSelection.Areas
                        'necessary to get the columns from code-behind
                        For Column As Integer = Area.Column To Area.Column + Area.ColumnCount - 1
                            If worksheet.Cells(0, Column).EntireColumn.Hidden Then
                                HiddenColumns.Add(Column)
                            End If
                        Next

                    Next

                    ColumnWidthMode = True
                    ' The sheet stays unprotected and headings stay visible while the user drags.
                    ' Protection is restored by ColumnsWidthStore.
                    frmEstimate.UnprotectBOQ()
                    worksheet.WindowInfo.DisplayHeadings = True
                    wbView.AdaptThumbNails()    'otherwise the thumbnails are stickt under the headings and will not be shown

                End If
        End Select
        FColumnWidth.Dispose()

    End Sub

    ' columns changed outside... fe to prepare a workbook: if in sync with main bill then these changes may not change main bill
    Friend Sub RangeChanged(range As IRange)
        ' Reacts only in column-width mode, outside a store that is already running, for columns
        ' other than 0, and when the range has one defined width. A width dragged down to 0 is
        ' raised to 1 so the column does not become hidden.
        If Not StoreIsBusy AndAlso range.Column <> 0 AndAlso ColumnWidthMode AndAlso range.ColumnWidthDefined Then
            If range.ColumnWidth = 0 Then
                range.ColumnWidth = 1
            End If
            ColumnsWidthStore()
        End If
    End Sub

    Private Sub ColumnsWidthStore(Optional forced As Boolean = False)    ' store columnWidth in case needed

        ' StoreIsBusy blocks re-entry, because the hiding and cell writes below can raise
        ' RangeChanged again.
        If Not StoreIsBusy AndAlso (ColumnWidthMode Or forced) Then

            Try
                StoreIsBusy = True

                ' One undo transaction covers re-hiding, the stored string and the row-5 writes,
                ' so they commit or roll back together.
                clUndo.BeginTransaction("", Nothing)
                Dim ColumnsChanges As String = ""
                ' The branch follows the active tab index, not WhereAmI as the dialog does.
                If wbView.ActiveTabIndex = 0 Then
                    frmEstimate.UnprotectBOQ()
                    If ColumnWidthMode And HiddenColumns IsNot Nothing Then
                        For Each hiddenColumn In HiddenColumns
                            CondensedWorksheet.Cells(0, hiddenColumn).EntireColumn.Hidden = True
                        Next
                    End If
                    frmEstimate.ProtectBOQ()
                    Dim column As Integer = 0
                    ' Reads the widths of columns 0 to 27 (28 values) from row 2, each formatted
                    ' by FormatNumberToUSByReplacing. Example: widths 10 and 8.5 start the string
                    ' as "10;8.5;".
                    Do
                        ColumnsChanges = ColumnsChanges & clGlobalization.FormatNumberToUSByReplacing(wbView.ActiveWorksheet.Cells(2, column).ColumnWidth.ToString) & ";"
                        column = column + 1
                    Loop Until column > 27

                    ' Trim removes the trailing separator before the string is saved in the form
                    ' and in the estimate information.
                    ColumnsChanges = ColumnsChanges.Trim(";"c)
                    frmEstimate.BoQColumnWidth0 = ColumnsChanges
                    estimate.SetInformation("BoQColumnWidth0", , ColumnsChanges, , True)

                Else
                    frmEstimate.UnprotectBOQ()
                    If ColumnWidthMode And HiddenColumns IsNot Nothing Then
                        For Each column In HiddenColumns
                            ExpandedWorksheet.Cells(0, column).EntireColumn.Hidden = True
                        Next
                    End If
                    ' Tab 1 stores columns 26 to MaxCol, read from row 12. Each width is also
                    ' written into row 5 of that column, keeping any text after "|". Example:
                    ' "12|Number" with a new width of 15 becomes "15|Number".
                    For column As Integer = 26 To MaxCol
                        ColumnsChanges = ColumnsChanges & clGlobalization.FormatNumberToUSByReplacing(wbView.ActiveWorksheet.Cells(12, column).ColumnWidth.ToString) & ";"
                        Dim MyColon As Integer = ExpandedWorksheet.Cells(5, column).Text.IndexOf("|")
                        If MyColon >= 0 Then
                            Dim MyType As String = ExpandedWorksheet.Cells(5, column).Text.Substring(MyColon + 1)
                            ExpandedWorksheet.Cells(5, column).Value = wbView.ActiveWorksheet.Cells(12, column).ColumnWidth & "|" & MyType
                        Else
                            ExpandedWorksheet.Cells(5, column).Value = wbView.ActiveWorksheet.Cells(12, column).ColumnWidth
                        End If
                        'additionally, the columnwidth for the variables, must also be stored: fe is raised if insertions/deletions (insert/delete required row formula)
                        SaveColumnFormatting(column)
                    Next

                    frmEstimate.ProtectBOQ()
                    ColumnsChanges = ColumnsChanges.Trim(";"c)
                    frmEstimate.BoQColumnWidth1 = ColumnsChanges
                    estimate.SetInformation("BoQColumnWidth1", , ColumnsChanges, , True)

                End If

                ' Committed even when the string is empty. Any exception rolls the transaction
                ' back, and Finally always clears StoreIsBusy.
                clUndo.CommitTransaction()      'must be called also if ColumnsChanges = "" 

            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex)
            Finally
                StoreIsBusy = False
            End Try
        End If

    End Sub

    Friend Sub ActiveTabChanged()

        ' Runs only when the class is Idle. It sets Busy, so calls made during its work do nothing
        ' until Finally resets the state.
        If State = ClassState.Idle Then         ' only do something when there are no changes from boq-class itself (fe problem with network)... 
            Try
                State = ClassState.Busy
                ' When invalidated, values are adapted for everything (empty description).
                ' Otherwise only the descriptions collected in ChangedTasks are adapted, and that
                ' list is cleared afterwards.
                If Invalidated Then
                    AdaptValues("")      'recalculates as needed
                    estimate.AdaptOwnerAndGuidInExpanded("")  ' adapt dependant on if guid is filled in
                    'update of rows is not taken in account: would probably mean that user is working for long time
                    'whilst other is updating...
                    For Column As Integer = 26 To MaxCol
                        ' Columns marked "User" in row 0 and "C" in row 8 get their row-7 formula
                        ' reapplied through AdaptWBSColumnInExpanded.
                        If ExpandedWorksheet.Cells(0, Column).Text = "User" And ExpandedWorksheet.Cells(8, Column).Text = "C" Then
                            Dim MyFormula As String = ExpandedWorksheet.Cells(7, Column).Text
                            AdaptWBSColumnInExpanded("", Column, MyFormula)
                        End If
                    Next

                Else
                    For Each description In ChangedTasks
                        AdaptValues(description)    'recalculates as needed
                        estimate.AdaptOwnerAndGuidInExpanded(description)
                        For column As Integer = 26 To MaxCol
                            ' Here the same reapply runs once for each changed task, and it is
                            ' also called with an empty description.
                            If ExpandedWorksheet.Cells(0, column).Text = "User" And ExpandedWorksheet.Cells(8, column).Text = "C" Then
                                Dim MyFormula As String = ExpandedWorksheet.Cells(7, column).Text
                                AdaptWBSColumnInExpanded("", column, MyFormula)
                            End If
                        Next
                    Next
                End If
                ChangedTasks.Clear()
                AdaptDisplayReference() 'rowheight

                AdaptRibbon()       'ribbon, css
                CreateValidationList()


            Catch ex As Exception
                MyError(ex, True)
            Finally
                State = ClassState.Idle
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns at once when CondensedValues is Nothing, because GetRowsInfo reads from it.
    ''' </summary>
    Friend Sub AdaptDisplayReference()
        'rowheight
        If CondensedValues IsNot Nothing Then
            Dim RowsInfo As RowInfo = GetRowsInfo()     ' will reread LastRowInCondensed/Expanded AND check if changes in textstyle which hide these lines
            ' AdaptDisplayReferenceBusy stays set only while the display reference and active tab
            ' are being changed.
            wbView.AdaptDisplayReferenceBusy = True

            If frmEstimate.WhereAmI = "A" Then
                ' Rows are 0-based but addresses are 1-based, hence the +1. Example:
                ' LastRowInCondensed = 40 gives "A1:T41". The expanded view starts at column AA
                ' (index 26).
                frmEstimate.AdaptDisplayReference(0, "A1:T" & RowsInfo.LastRowInCondensed + 1)
                wbView.ActiveTabIndex = 0
            ElseIf frmEstimate.WhereAmI = "B" Then
                frmEstimate.AdaptDisplayReference(1, "AA1:" & GetColumnAsLetters(MaxCol) & RowsInfo.LastRowInExpanded + 1)
                wbView.ActiveTabIndex = 1
            End If
            wbView.AdaptDisplayReferenceBusy = False

            'find last not hidden column: bl gets set fe in case of information/user columns
            For Column As Integer = 19 To 0 Step -1
                If Not CondensedWorksheet.Cells(0, Column).EntireColumn.Hidden Then
                    CondensedWorksheet.PageSetup.PrintArea = "A1:" & GetColumnAsLetters(Column) & RowsInfo.LastRowInCondensed + 1
                    Exit For
                End If
            Next
            For Column As Integer = MaxCol To 0 Step -1
                If Not ExpandedWorksheet.Cells(0, Column).EntireColumn.Hidden Then
                    ExpandedWorksheet.PageSetup.PrintArea = "AA1:" & GetColumnAsLetters(Column) & RowsInfo.LastRowInExpanded + 1
                    Exit For
                End If
            Next
        End If

    End Sub

    Private Sub AdaptColumnWidth()
        'http://www.spreadsheetgear.com/devguide/using-the-workbookview-and-workbookviewcontrol-controls/recipes-and-examples.html

    End Sub
    ''' <summary>
    ''' The first data rows are fixed at 2 (condensed) and 12 (expanded). The last rows come from
    ''' each UsedRange; for example, Row 0 with RowCount 50 gives 49.
    ''' </summary>
    Private Function GetRowsInfo() As RowInfo

        GetRowsInfo.FirstRowInCondensed = 2
        GetRowsInfo.FirstRowInExpanded = 12
        GetRowsInfo.LastRowInCondensed = CondensedWorksheet.UsedRange.Row + CondensedWorksheet.UsedRange.RowCount - 1
        GetRowsInfo.LastRowInExpanded = ExpandedWorksheet.UsedRange.Row + ExpandedWorksheet.UsedRange.RowCount - 1
        ' The number N read from CondensedValues(2, 228) fixes the row layout. Example: N = 30
        ' gives LastNormalRow 28, TotalHeaderRow 29, FreeArea 32 and OptionHeaderRow 32 +
        ' FreeAreaSize.
        GetRowsInfo.LastNormalRow = CondensedValues(2, 228).Number - 2 'nummerBase is always constant: and the US version of the address will always return a 0
        GetRowsInfo.TotalHeaderRow = CondensedValues(2, 228).Number - 1
        GetRowsInfo.FreeArea = GetRowsInfo.TotalHeaderRow + 3
        GetRowsInfo.OptionHeaderRow = GetRowsInfo.TotalHeaderRow + 3 + frmEstimate.FreeAreaSize  'totaalheaderrow + 2(teksten) + freeareaSize

    End Function

    ''' <summary>
    ''' Walks up from the given expanded row to row 12 until column 0 holds a 24-character value. It
    ''' then returns that row's column-5 value minus 1, or -1 if no such row exists.
    ''' </summary>
    Private Function GetRowInCondensed(RowInDetailed As Integer) As Integer

        For row As Integer = RowInDetailed To 12 Step -1
            If Len(CStr(ExpandedWorksheet.Cells(row, 0).Value)) = 24 Then
                Return CInt(ExpandedWorksheet.Cells(row, 5).Value - 1)
            End If
        Next
        Return -1

    End Function

    Friend Sub Cut()

        Try
            wbView.BeginUpdate()
            ' The selection is replaced by the valid range before any check, so the checks below
            ' see the adjusted selection.
            wbView.RangeSelection = GetValidRange(ValidRangeType.All, Nothing)
            If wbView.RangeSelection.AreaCount > 1 Then
                MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CutOnlyForSingleArea, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                Exit Sub
            End If

            ' A selection with mixed lock states (LockedDefined false) is treated as locked.
            If Not wbView.RangeSelection.LockedDefined Or wbView.RangeSelection.Locked Then
                ' A single cell on tab 1 in the document, workbook or variables columns runs that
                ' column's own action (delete or edit) instead of a cut. Other locked selections
                ' get a warning.
                If wbView.RangeSelection.AreaCount = 1 AndAlso wbView.RangeSelection.CellCount = 1 AndAlso wbView.ActiveTabIndex = 1 Then
                    If wbView.ActiveCell.Column = ColumnDocument Then
                        DeleteInrowDocument()
                        Exit Sub
                    End If
                    If wbView.ActiveCell.Column = ColumnWorkbook Then
                        DeleteInrowWorkbook()
                        Exit Sub
                    End If
                    If wbView.ActiveCell.Column = ColumnHasWBSVariables Then
                        EditWBSVariablesFromInterraction()
                        Exit Sub
                    End If
                    If wbView.ActiveCell.Column = ColumnVariablesWorkbook Then
                        EditVariablesWorkbookFromInterraction()
                        Exit Sub
                    End If
                End If
                MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CutNotOnLockedCells, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                Exit Sub
            End If

            Dim contextFlag As Boolean = False
            Dim cutData As DataObject
            Dim context As Common.Context
            Dim contextRow As Integer = 0
            context = GetContext(contextFlag, contextRow, True, False, Nothing)
            ' In the free area the cut goes to commandLauncher.ExcelCut. Its undo transaction is
            ' committed only when that call returns True.
            If context = Common.Context.FreeArea Then
                clUndo.BeginTransaction(My.Resources.Resources.General_Cut, GetPositionInfo(), False)
                Try
                    If commandLauncher.ExcelCut(wbView.RangeSelection) Then
                        clUndo.CommitTransaction(Nothing)
                    Else
                        clUndo.RollBackTransaction()
                    End If
                Catch ex As Exception
                    clUndo.RollBackTransaction()
                    MyError(ex, True)
                End Try
                Exit Sub
            End If

            If Not IsPasteAbleArea(wbView.RangeSelection) Then
                If wbView.RangeSelection.ColumnCount > 1 Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CutNotOnMultipleColumns, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                    Exit Sub
                End If
                ' And binds tighter than Or. Multi-cell cuts are refused unless they sit in column
                ' 1 on tab 0, or in the description or a description-language column on tab 1.
                If (wbView.ActiveTabIndex = 0 And wbView.RangeSelection.Column <> 1 Or wbView.ActiveTabIndex = 1 And wbView.RangeSelection.Column <> ColumnDesc And Not ColumnDescLanguages.ContainsKey(wbView.RangeSelection.Column)) And wbView.RangeSelection.CellCount > 1 Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CutNotOnMultipleCells, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                    Exit Sub
                End If
            End If

            ' The normal copy runs first. Then the cut copy's data object is pasted back with the
            ' last argument False, where Paste passes True.
            Copy(CopyType.normal)
            cutData = Copy(CopyType.cut)
            pasteObject(cutData, My.Resources.Resources.General_Cut, PasteType.All, PasteOperation.None, False, False, False)

        Catch ex As Exception
            MyError(ex, True)
        Finally
            wbView.EndUpdate()
        End Try

    End Sub

    Friend Sub Paste(pasteType As PasteType, pasteOperation As PasteOperation, skipBlanks As Boolean, transpose As Boolean)

        Try
            wbView.BeginUpdate()
            ' EndUpdate in Finally resumes the view even when pasting throws.
            pasteObject(Clipboard.GetDataObject(), My.Resources.Resources.General_Paste, pasteType, pasteOperation, skipBlanks, transpose, True)
        Catch ex As Exception
            MyError(ex, True)
        Finally
            wbView.EndUpdate()
        End Try

    End Sub

    Friend Sub PasteSpecial()

        Dim FPasteSpecial As New frmPasteSpecial
        ' The chosen options are read before Dispose, then passed to Paste. Cancel only disposes
        ' the form.
        If FPasteSpecial.ShowDialog() = DialogResult.OK Then
            Dim selectedPasteType As PasteType = FPasteSpecial.PasteType
            Dim selectedPasteOperation As PasteOperation = FPasteSpecial.PasteOperation
            Dim selectedSkipBlanks As Boolean = FPasteSpecial.SkipBlanks
            Dim selectedTranspose As Boolean = FPasteSpecial.Transpose
            FPasteSpecial.Dispose()
            Paste(selectedPasteType, selectedPasteOperation, selectedSkipBlanks, selectedTranspose)
        Else
            FPasteSpecial.Dispose()
        End If

    End Sub

    Private Function IsPasteAbleArea(range As IRange) As Boolean

        ' Only the expanded sheet (index 1) with an editable column profile can be pasted into.
        If range.Worksheet.Index <> 1 Then
            Return False
        End If
        If Not GetColumnProfile(range).Editable Then
            Return False
        End If

        Dim worksheet As IWorksheet = range.Worksheet
        For Each cell As IRange In range
            For column As Integer = cell.Column To cell.Column + cell.ColumnCount - 1
                ' Description cells always pass. Unit, item and quantity cells are refused where
                ' column 5 of the row holds a number above 0. Any other column passes only if it
                ' is a description- or unit-language column.
                Select Case column
                    Case ColumnDesc
                    Case ColumnUnit, ColumnItem, ColumnQty
                        For row As Integer = cell.Row To cell.Row + cell.RowCount - 1
                            If IsNumeric(worksheet.Cells(row, 5).Value) AndAlso worksheet.Cells(row, 5).Value > 0 Then
                                Return False
                            End If
                        Next
                    Case Else
                        If Not ColumnDescLanguages.ContainsKey(column) AndAlso Not ColumnUnitLanguages.ContainsKey(column) Then
                            Return False
                        End If
                End Select
            Next
        Next
        Return True

    End Function

End Class

End Namespace
