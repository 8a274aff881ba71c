' Formats the bill of quantities, which is kept as two linked sheets. The expanded sheet holds the
' detailed rows, and the condensed sheet has one row per task whose columns 226 to 228 store
' one-based row positions in the expanded sheet. Alignment, font and spacing commands read those
' positions, unprotect the sheet, change cells and reprotect it in a Finally block. Spacing is an
' estimate-wide value from 0 to 8 that becomes the height of the spacer row above each position.
' Font and alignment edits on task descriptions run inside an undo transaction that records the
' description memo of each task block it closes.
Imports QDAPI.Estimate
Imports MelneRia
Imports Ixdaza.CommonApi
Imports Ixdaza.CommonApi.BlobManagement
Imports QDAPI.Common
Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands


    ''' <summary>
    ''' Re-aligns the quantity and price columns in both sheets using the estimate's alignment
    ''' settings. In the expanded sheet it covers rows FirstRowInExpanded to TotalHeaderRow + 2. It
    ''' then covers OptionHeaderRow + 1 to the last row, but only when rows exist past
    ''' OptionHeaderRow, so the rows in between are left untouched. Errors are reported through
    ''' MyError, and the Finally block reprotects the sheet even after a failure.
    ''' </summary>
    Private Sub SetBoQAlignments()
        Try
            Dim HAlignPrices As ColumnHalign = frmEstimate.PricesAlignment
            Dim HAlignQuantity As ColumnHalign = frmEstimate.QuantitiesAlignment

            Dim RowsInfo As RowInfo = GetRowsInfo()
            frmEstimate.UnprotectBOQ()

            ExpandedWorksheet.Cells(RowsInfo.FirstRowInExpanded, ColumnQty, RowsInfo.TotalHeaderRow + 2, ColumnQty).HorizontalAlignment = HAlignQuantity
            If RowsInfo.LastRowInExpanded > RowsInfo.OptionHeaderRow Then
                ExpandedWorksheet.Cells(RowsInfo.OptionHeaderRow + 1, ColumnQty, RowsInfo.LastRowInExpanded, ColumnQty).HorizontalAlignment = HAlignQuantity
            End If

            ' In the condensed sheet the quantity sits in fixed column 3.
            CondensedWorksheet.Cells(RowsInfo.FirstRowInCondensed, 3, RowsInfo.LastRowInCondensed, 3).HorizontalAlignment = HAlignQuantity

            ' CondensedRefs maps an expanded column to its condensed column. An expanded column is
            ' aligned as a price only when its condensed counterpart is listed in
            ' CondensedPricesCols.
            For Each iCol As Integer In CondensedRefs.Keys
                Dim CondensedCol As Integer = CondensedRefs(iCol)

                If CondensedPricesCols.Contains(CondensedCol) Then

                    ExpandedWorksheet.Cells(RowsInfo.FirstRowInExpanded, iCol, RowsInfo.TotalHeaderRow + 2, iCol).HorizontalAlignment = HAlignPrices

                    If RowsInfo.LastRowInExpanded > RowsInfo.OptionHeaderRow Then
                        ExpandedWorksheet.Cells(RowsInfo.OptionHeaderRow + 1, iCol, RowsInfo.LastRowInExpanded, iCol).HorizontalAlignment = HAlignPrices
                    End If
                End If
            Next

            ' Condensed price columns are aligned over the whole condensed row range, without the
            ' option-header gap used for the expanded sheet.
            For Each iCol As Integer In CondensedPricesCols
                CondensedWorksheet.Cells(RowsInfo.FirstRowInCondensed, iCol, RowsInfo.LastRowInCondensed, iCol).HorizontalAlignment = HAlignPrices
            Next
        Catch ex As Exception
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Sub

    ''' <summary>
    ''' Apply different font to a row according to the 'Struct' value
    ''' </summary>
    ''' <param name="UndoRedoSelectionBefore">If not null, selection before the call to this function if called by Undo/Redo</param>
    ''' <param name="UndoRedoSelectionAfter">If not null, selection after the call to this function if called by Undo/Redo</param>
    ''' <param name="UndoRedoAction">True if called by Undo/Redo</param>
    Friend Function PoliceRows(Optional ByVal UndoRedoSelectionBefore As SpreadsheetGear.IRange = Nothing,
                               Optional UndoRedoSelectionAfter As SpreadsheetGear.IRange = Nothing,
                               Optional ByVal UndoRedoAction As Boolean = False) As Boolean

        ' For undo/redo, the BoQ view is shown and the selection is set to the post-action range,
        ' so the active-cell logic below works on the same row as the original call.
        ' UndoRedoSelectionBefore is not read in this method.
        If UndoRedoAction Then
            frmEstimate.SwitchToBoQ(False)
            ExpandedWorksheet.WindowInfo.RangeSelection = UndoRedoSelectionAfter
        End If

        Dim tk As Integer
        Dim TaskLevel As Integer
        Dim TotalCapt, TotalNature, NbRows As Integer
        Dim i As Integer
        Dim GoAhead As Boolean
        Dim RowsToApplyString As List(Of Integer)

        'Checks if the active cell is situated in the expanded BoQ
        If wbView.ActiveTabIndex = 0 Then Return False
        ' Column 5 of an expanded row holds a condensed row number plus one. A stored 0 therefore
        ' gives i = -1, meaning no task is referenced on that row.
        i = CInt(ExpandedWorksheet.Cells(wbView.ActiveCell.Row, 5).Value - 1)
        tk = wbView.ActiveCell.Row

        ' Walks upward from the active row until a row with a non-zero column 5 is found; the
        ' first pass re-reads the active row itself. Example: row 40 holds 0, row 39 holds 0 and
        ' row 38 holds 6, so i ends as 5. Going past row 0 without a match returns False.
        Do
            If i = -1 Then
                i = CInt(ExpandedWorksheet.Cells(tk, 5).Value - 1)
                tk -= 1
                If tk < 0 AndAlso i = -1 Then Return False
            End If
        Loop Until i <> -1
        ' Column 222 gives the task level. In minute mode, a column 221 value of 1 forces level 7
        ' and is the only case in which the function returns True.
        TaskLevel = CInt(CondensedWorksheet.Cells(i, 222).Value)

        GoAhead = CBool(frmEstimate.BoQFontsMinuteMode AndAlso CondensedWorksheet.Cells(i, 221).Value = 1)
        If GoAhead Then TaskLevel = 7

        ' Columns 226 to 228 hold one-based expanded-row values, and subtracting 1 gives sheet
        ' rows. The active row is tested against the single row TotalNature, or against the span
        ' from TotalCapt to TotalCapt + NbRows.
        TotalCapt = CInt(CondensedWorksheet.Cells(i, 226).Value - 1)
        NbRows = CInt(CondensedWorksheet.Cells(i, 227).Value - 1)
        TotalNature = CInt(CondensedWorksheet.Cells(i, 228).Value - 1)

        ' On the TotalNature row the totals font is applied at level 12 when the task level is
        ' above 0, including the forced 7, and at level 14 otherwise.
        If wbView.ActiveCell.Row = TotalNature And TaskLevel > 0 Then
            TaskLevel = 12
            ApplyPoliceByLevel(TaskLevel)
            ApplyFonts(FontTypes.Totals, FontSelections.All, False)
        ElseIf wbView.ActiveCell.Row = TotalNature Then
            TaskLevel = 14
            ApplyPoliceByLevel(TaskLevel)
            ApplyFonts(FontTypes.Totals, FontSelections.All, False)

        ElseIf wbView.ActiveCell.Row >= TotalCapt And wbView.ActiveCell.Row <= TotalCapt + NbRows Then
            ' Inside the span the level is shifted by one before styling. Example: stored level 2
            ' becomes 3 and RowsToApplyString holds {2}. The forced 7 becomes 8 and gives {7}. A
            ' result outside 1 to 8 passes Nothing.
            TaskLevel += 1
            ApplyPoliceByLevel(TaskLevel, wbView.ActiveCell.Row > TotalCapt)

            If TaskLevel >= 1 And TaskLevel <= 8 Then
                RowsToApplyString = New List(Of Integer)
                RowsToApplyString.Add(TaskLevel - 1)
            Else
                RowsToApplyString = Nothing
            End If

            ' Rows after TotalCapt get description fonts with the True flag and ApplyTo.OtherRows.
            ' The TotalCapt row itself uses False and ApplyTo.OnlyFirstRow.
            If wbView.ActiveCell.Row > TotalCapt Then
                ApplyFonts(FontTypes.Description, FontSelections.All, True, RowsToApplyString, ApplyTo.OtherRows)
            Else
                ApplyFonts(FontTypes.Description, FontSelections.All, False, RowsToApplyString, ApplyTo.OnlyFirstRow)
            End If
        End If
        Return GoAhead
    End Function
    ''' <summary>
    ''' Resets protection, indent formatting and background for expanded rows FirstRowInExpanded to
    ''' LastRowInExpanded. Only the detailed row that GetInfoOfDetailedRow resolves for the first
    ''' row is read, and its indent from column 2 applies to the whole range. A non-numeric indent
    ''' gives -1, which skips FormatRow.
    ''' </summary>
    Private Sub ClearRangeInBOQ(ByVal FirstRowInExpanded As Integer,
                                ByVal LastRowInExpanded As Integer)

        Dim Indent As Integer
        Dim DetailedRow As Integer
        Dim sid As String = ""
        Dim SpacGuid As Integer = 0

        GetInfoOfDetailedRow(FirstRowInExpanded, sid, DetailedRow, SpacGuid)
        If IsNumeric(DetailedValues(DetailedRow, 2).Number) Then
            Indent = CInt(DetailedValues(DetailedRow, 2).Number)
        Else
            Indent = -1
        End If

        ' In minute mode, a detailed row whose column 1 equals 1 is formatted at indent 7,
        ' matching the level 7 that PoliceRows forces in the same mode.
        If frmEstimate.BoQFontsMinuteMode AndAlso IsNumeric(DetailedValues(DetailedRow, 1).Number) Then
            If DetailedValues(DetailedRow, 1).Number = 1 Then
                Indent = 7
            End If
        End If

        'Locks columns
        ExpandedWorksheet.Cells(FirstRowInExpanded, 26, LastRowInExpanded, MaxCol).Cells.Locked = True

        ' Everything from column 26 is locked first, then only the item, description, unit,
        ' quantity and language columns are unlocked, leaving just those editable once the sheet
        ' is protected. Reversing the order would lock them again.
        ExpandedWorksheet.Cells(FirstRowInExpanded, ColumnItem, LastRowInExpanded, ColumnItem).Cells.Locked = False
        ExpandedWorksheet.Cells(FirstRowInExpanded, ColumnDesc, LastRowInExpanded, ColumnDesc).Cells.Locked = False
        ExpandedWorksheet.Cells(FirstRowInExpanded, ColumnUnit, LastRowInExpanded, ColumnUnit).Cells.Locked = False

        For Each iCol As Integer In ColumnUnitLanguages.Keys
            ExpandedWorksheet.Cells(FirstRowInExpanded, iCol, LastRowInExpanded, iCol).Cells.Locked = False
        Next

        ExpandedWorksheet.Cells(FirstRowInExpanded, ColumnQty, LastRowInExpanded, ColumnQty).Cells.Locked = False
        For Each iCol As Integer In ColumnDescLanguages.Keys
            ExpandedWorksheet.Cells(FirstRowInExpanded, iCol, LastRowInExpanded, iCol).Cells.Locked = False
        Next

        If FontImageRows.BoQTaskBuffer IsNot Nothing And Indent >= 0 Then
            ' Indent + 1 is passed, so indent 0 formats as level 1 and the minute-mode indent 7
            ' formats as level 8.
            FormatRow(FirstRowInExpanded, LastRowInExpanded, Indent + 1, False, False, True, False)
        End If

        ' Background colours are copied from row 12 of the detailed image for every column from 26
        ' up to MaxCol. The description column and its language variants are skipped and keep
        ' their current fill.
        For i As Integer = 26 To MaxCol
            If i <> ColumnDesc AndAlso Not ColumnDescLanguages.ContainsKey(i) Then
                ExpandedWorksheet.Cells(FirstRowInExpanded, i, LastRowInExpanded, i).Interior.Color = CellsImageDetailed(12, i).Interior.Color
            End If
        Next
    End Sub
    ''' <summary>
    ''' Space = -1 opens the spacing dialog seeded with the current value. If the dialog is
    ''' cancelled, Space stays -1 and the range check below turns the call into a no-op; any other
    ''' out-of-range value is ignored the same way. An accepted value is stored on the form and in
    ''' the estimate information before AdaptSpacing resizes the rows.
    ''' </summary>
    Friend Sub SetSpacing(ByVal Space As Integer)
        'Defines vertical spacing between paragraphs in the BoQ 
        'Values are from 0 to 8
        '0 : no spacing
        '8 : maximum spacing

        Dim frm As frmBoQSpacing
        If Space = -1 Then                                          'user ask for changing spacing directly 
            frm = New frmBoQSpacing(frmEstimate.BoQSpacing)
            If frm.ShowDialog = DialogResult.OK Then
                Space = frm.Spacing
            End If
            frm.Dispose()
        End If

        'Redefines spacing and update database
        If Space >= 0 AndAlso Space <= 8 Then
            frmEstimate.BoQSpacing = Space
            estimate.SetInformation("BoQSpacing", Space, "", True, True)
            AdaptSpacing()
        End If
    End Sub
    ''' <summary>
    ''' Readjusts vertical spacing following a general modification of the spacing at the level of the estimate
    ''' </summary>
    Friend Sub AdaptSpacing() Implements ISpecialCommands.AdaptSpacing
        'Readjusts spacing
        Dim Space As Integer = frmEstimate.BoQSpacing
        Dim LastRowCondensed As Integer
        Dim i As Integer

        frmEstimate.UnprotectBOQ()
        ' Condensed rows start at row 2, so the last row is the count of records with
        ' BOQPosOnScreen >= 0 plus one. With 10 such records, rows 2 to 11 are visited.
        LastRowCondensed = CountRecordsInBOQ("WHERE BOQPosOnScreen >= 0") + 1
        For i = 2 To LastRowCondensed
            Dim optionLineInCap As Integer = CInt(CondensedValues(i, 226).Number - 1)
            ' A stored value of 0 or less gives a negative position. Row 13 is then used as a
            ' fallback and the reindex warning is shown, once for each such condensed row.
            If optionLineInCap < 0 Then
                optionLineInCap = 13
                MsgBox(My.Resources.Resources.PleaseReindexWBS, MsgBoxStyle.Exclamation)
            End If
            ' The spacer row is the one just above each position. Its height is Space * 13 / 8
            ' points, so 4 gives 6.5 and 8 gives 13. Spacing 0 sets 0.1 rather than 0.
            If Space = 0 Then
                ExpandedWorksheet.Cells(optionLineInCap - 1, 0).EntireRow.RowHeight = 0.1
            Else
                ExpandedWorksheet.Cells(optionLineInCap - 1, 0).EntireRow.RowHeight = Space * 13 / 8
            End If
            ' The same spacer rule is applied above the column-228 row, but only when that row is
            ' beyond 2, so this branch never resizes rows 0 and 1.
            If CondensedValues(i, 228) IsNot Nothing Then
                If IsNumeric(CondensedValues(i, 228).Number) Then
                    Dim LineInCondensed As Integer = CInt(CondensedValues(i, 228).Number) - 1
                    If IsNumeric(LineInCondensed) AndAlso LineInCondensed > 2 Then
                        If Space = 0 Then
                            ExpandedWorksheet.Cells(LineInCondensed - 1, 0).EntireRow.RowHeight = 0.1
                        Else
                            ExpandedWorksheet.Cells(LineInCondensed - 1, 0).EntireRow.RowHeight = Space * 13 / 8
                        End If
                    End If
                End If
            End If
        Next

        frmEstimate.ProtectBOQ()
        ' After the heights are rewritten, branches collapsed in the task tree are collapsed again
        ' in the sheet. This happens only once the estimate form has finished loading.
        If frmEstimate.Loaded Then
            Dim CollapseList As List(Of String) = frmEstimate.GetCollapsedTaskIndices(frmEstimate.TreeView1)
            CollapseBranches(CollapseList)
        End If
    End Sub

    ''' <summary>
    ''' Autofits each row in the range. For every row whose column 0 holds a 24-character text, it
    ''' then sets the row above to the same spacer height AdaptSpacing uses, so row
    ''' FirstRowInExpanded - 1 can also change.
    ''' </summary>
    Private Sub SetRowHeight(ByVal FirstRowInExpanded As Integer, ByVal LastRowInExpanded As Integer)
        Dim Space As Integer = frmEstimate.BoQSpacing
        For iRow As Integer = FirstRowInExpanded To LastRowInExpanded
            CellsImageDetailed(iRow, 0).EntireRow.AutoFit()
            If DetailedValues(iRow, 0) IsNot Nothing AndAlso DetailedValues(iRow, 0).Text IsNot Nothing AndAlso DetailedValues(iRow, 0).Text.Length = 24 Then
                If Space = 0 Then
                    CellsImageDetailed(iRow - 1, 0).EntireRow.RowHeight = 0.1
                Else
                    CellsImageDetailed(iRow - 1, 0).EntireRow.RowHeight = 13 * Space / 8
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Converts a condensed row into its expanded range, using the one-based values stored in
    ''' columns 226 and 228.
    ''' </summary>
    Private Sub SetRowHeight(ByVal RowInCondensed As Integer)
        SetRowHeight(CInt(CondensedValues(RowInCondensed, 226).Number - 1), CInt(CondensedValues(RowInCondensed, 228).Number - 1))
    End Sub

    ''' <summary>
    ''' Applies the font style named by tag to the area chosen by GetContext; in the BoQ case only
    ''' Bold, Italic, Strikeout and Underline have an effect. Contexts without formatting rights
    ''' exit early and never reach SaveSelectedColumnsFormatting.
    ''' </summary>
    Friend Sub Font(ByVal tag As String, ByVal checked As Boolean)
        Select Case GetContext(False, 0, True, False, Nothing)
            Case Context.General
                If Not GetFreeAreaProfile.Formatting Then Exit Sub
                FontUser(tag, checked, False, Nothing)
            Case Context.User, Context.CashFlow, Context.MultipleLinesHeader, Context.ColumnsEditing
                If Not GetColumnProfile(Nothing).Formatting Then Exit Sub
                FontUser(tag, checked, False, Nothing)
            Case Context.Bpu
                If Not GetColumnProfile(Nothing).Formatting Then Exit Sub
                Dim TaskIndice As String
                Dim DetailedFirstRowSelected As Integer
                Dim DetailedLastRowSelected As Integer

                frmEstimate.UnprotectBOQ()
                Try
                    Dim Selection As SpreadsheetGear.IRange = wbView.RangeSelection
                    Dim RowInDetailed As Integer

                    TaskIndice = ""

                    'UNDO/REDO
                    If frmEstimate.WhereAmI(False, False) <> "B" Then Exit Sub
                    ' Execution reaches this line only when WhereAmI returned "B". The earlier
                    ' Exit Sub skips the transaction entirely, but it still runs Finally, which
                    ' reprotects the sheet.
                    clUndo.BeginTransaction(String.Format(My.Resources.Resources.Undo_Font, TranslateTags(tag)), GetPositionInfo, False)

                    ' When the selection starts at row 0, the whole BoQ range from GetRowsInfo is
                    ' used. Otherwise the first and last selected rows are mapped to detailed
                    ' rows.
                    If Selection.Row > 0 Then
                        GetInfoOfDetailedRow(Selection.Row, "", DetailedFirstRowSelected, 0)
                        GetInfoOfDetailedRow(Selection.Row + Selection.RowCount - 1, "", 0, DetailedLastRowSelected)
                    Else
                        Dim RowsInfo As RowInfo = GetRowsInfo()
                        DetailedFirstRowSelected = RowsInfo.FirstRowInExpanded
                        DetailedLastRowSelected = RowsInfo.LastRowInExpanded
                    End If

                    ' Rows are scanned as task blocks. An unlocked description row opens a block
                    ' and becomes its first row when its context is a subtotal or item switch, or
                    ' one of the other listed contexts if AllInParentEnabled. The scan can start
                    ' before the selection, but styles are applied only to block rows that are
                    ' also selected.
                    For RowInDetailed = DetailedFirstRowSelected To DetailedLastRowSelected
                        If TaskIndice = "" AndAlso DetailedValues(RowInDetailed, 0) IsNot Nothing AndAlso Not ExpandedWorksheet.Cells(RowInDetailed, ColumnDesc).Locked Then
                            Select Case GetContext2(ExpandedWorksheet.Cells(RowInDetailed, ColumnDesc), False, False)
                                Case Context.SubTotalSelected, Context.ItemSwitchDescriptionSelected
                                    TaskIndice = DetailedValues(RowInDetailed, 0).Text
                                    DetailedFirstRowSelected = RowInDetailed
                                Case Context.GroupTotalSelected, Context.DescriptionItemSelected, Context.UnitItemSelected, Context.DescriptionCellSelected, Context.UnitCellSelected
                                    If frmEstimate.AllInParentEnabled Then
                                        TaskIndice = DetailedValues(RowInDetailed, 0).Text
                                        DetailedFirstRowSelected = RowInDetailed
                                    End If
                            End Select
                        End If
                        ' A locked description row closes the open block. For a 24-character task
                        ' indice, the block's description memo, read from its first row, is
                        ' written into the undo transaction. The block rows before this one were
                        ' already restyled, so the memo carries the new formatting.
                        If ExpandedWorksheet.Cells(RowInDetailed, ColumnDesc).Locked Then
                            If Len(TaskIndice) = 24 Then
                                Dim ti As New TaskInfo
                                Dim tm As New TaskMask
                                tm.ReturnNone()
                                tm.DataMemo = True
                                ti.TaskMaskObject = tm
                                ti.UseTaskMask = True
                                ti.DataMemo = GetBytes2Write2BoqMemo(DetailedFirstRowSelected, 0, ColumnDesc, "", "", "")
                                clUndo.WriteTaskInfo(ti, TaskIndice, False, False, True)
                            End If
                            TaskIndice = ""
                        End If
                        If TaskIndice <> "" AndAlso RowInDetailed >= Selection.Row And RowInDetailed <= (Selection.Row + Selection.RowCount - 1) Then
                            ' Each style is set on the description column and on every language
                            ' description column, so all language versions match.
                            Select Case tag
                                Case "Bold"
                                    ExpandedWorksheet.Cells(RowInDetailed, ColumnDesc).Font.Bold = checked
                                    For Each iCol As Integer In ColumnDescLanguages.Keys
                                        ExpandedWorksheet.Cells(RowInDetailed, iCol).Font.Bold = checked
                                    Next
                                Case "Italic"
                                    ExpandedWorksheet.Cells(RowInDetailed, ColumnDesc).Font.Italic = checked
                                    For Each iCol As Integer In ColumnDescLanguages.Keys
                                        ExpandedWorksheet.Cells(RowInDetailed, iCol).Font.Italic = checked
                                    Next
                                Case "Strikeout"
                                    ExpandedWorksheet.Cells(RowInDetailed, ColumnDesc).Font.Strikethrough = checked
                                    For Each iCol As Integer In ColumnDescLanguages.Keys
                                        ExpandedWorksheet.Cells(RowInDetailed, iCol).Font.Strikethrough = checked
                                    Next
                                Case "Underline"
                                    If checked Then
                                        ExpandedWorksheet.Cells(RowInDetailed, ColumnDesc).Font.Underline = SpreadsheetGear.UnderlineStyle.[Single]
                                        For Each iCol As Integer In ColumnDescLanguages.Keys
                                            ExpandedWorksheet.Cells(RowInDetailed, iCol).Font.Underline = SpreadsheetGear.UnderlineStyle.[Single]
                                        Next
                                    Else
                                        ExpandedWorksheet.Cells(RowInDetailed, ColumnDesc).Font.Underline = SpreadsheetGear.UnderlineStyle.None
                                        For Each iCol As Integer In ColumnDescLanguages.Keys
                                            ExpandedWorksheet.Cells(RowInDetailed, iCol).Font.Underline = SpreadsheetGear.UnderlineStyle.None
                                        Next
                                    End If
                            End Select
                        End If
                    Next

                    clUndo.CommitTransaction(Nothing)

                Catch ex As Exception
                    ' On any failure the transaction is rolled back before the error is reported,
                    ' and Finally still reprotects the sheet.
                    clUndo.RollBackTransaction()
                    MyError(ex, True)
                Finally
                    frmEstimate.ProtectBOQ()
                End Try
            Case Else
                ' In the remaining contexts, the free-area context of the active cell decides. On
                ' a description free area only FontUser runs. Over a description row, the whole
                ' row from column 26 is styled and the totals font is reapplied: level 14 for the
                ' total row of condensed row 2, else 12, the same levels PoliceRows uses for total
                ' rows.
                Select Case GetContext2(Nothing, False, False)
                    Case Context.FreeAreaDescription
                        FontUser(tag, checked, True, Nothing)
                    Case Context.FreeAreaOnDescription
                        Dim rngDescription As SpreadsheetGear.IRange = ExpandedWorksheet.Cells(wbView.ActiveCell.Row, 26, wbView.ActiveCell.Row, MaxCol)
                        FontUser(tag, checked, True, rngDescription)

                        If wbView.ActiveCell.Row = CondensedValues(2, 228).Number - 1 Then
                            ApplyPoliceByLevel(14)
                        Else
                            ApplyPoliceByLevel(12)
                        End If
                        ApplyFonts(FontTypes.Totals, FontSelections.All, False)

                End Select
        End Select
        ' Runs after every branch that did not exit early.
        SaveSelectedColumnsFormatting(Nothing)
    End Sub

    ''' <summary>
    ''' Follows the same flow as Font, applying a horizontal alignment instead of a font style. Here
    ''' the sheet is unprotected and reprotected directly through ExpandedWorksheet rather than
    ''' through the frmEstimate wrappers.
    ''' </summary>
    Friend Sub HorAlign(ByVal HorAlign As SpreadsheetGear.HAlign)
        Select Case GetContext(False, 0, True, False, Nothing)
            Case Context.General
                If Not GetFreeAreaProfile.Formatting Then Exit Sub
                HorAlignUser(HorAlign, Nothing)
            Case Context.User, Context.CashFlow, Context.MultipleLinesHeader, Context.ColumnsEditing
                If Not GetColumnProfile(Nothing).Formatting Then Exit Sub
                HorAlignUser(HorAlign, Nothing)
            Case Context.Bpu
                If Not GetColumnProfile(Nothing).Formatting Then Exit Sub
                Dim TaskIndice As String
                Dim DetailedFirstRowSelected As Integer
                Dim DetailedLastRowSelected As Integer

                ExpandedWorksheet.Unprotect("")
                Try
                    Dim Selection As SpreadsheetGear.IRange = wbView.RangeSelection
                    Dim RowInDetailed As Integer

                    TaskIndice = ""

                    'UNDO/REDO
                    If frmEstimate.WhereAmI(False, False) <> "B" Then Exit Sub
                    ' The undo label uses the enum member name of HorAlign.
                    clUndo.BeginTransaction(String.Format(My.Resources.Resources.Undo_Alignment, HorAlign.ToString), GetPositionInfo, False)

                    If Selection.Row > 0 Then
                        GetInfoOfDetailedRow(Selection.Row, "", DetailedFirstRowSelected, 0)
                        GetInfoOfDetailedRow(Selection.Row + Selection.RowCount - 1, "", 0, DetailedLastRowSelected)
                    Else
                        Dim RowsInfo As RowInfo = GetRowsInfo()
                        DetailedFirstRowSelected = RowsInfo.FirstRowInExpanded
                        DetailedLastRowSelected = RowsInfo.LastRowInExpanded
                    End If

                    For RowInDetailed = DetailedFirstRowSelected To DetailedLastRowSelected
                        If TaskIndice = "" AndAlso DetailedValues(RowInDetailed, 0) IsNot Nothing AndAlso Not ExpandedWorksheet.Cells(RowInDetailed, ColumnDesc).Locked Then
                            Select Case GetContext2(ExpandedWorksheet.Cells(RowInDetailed, ColumnDesc), False, False)
                                Case Context.SubTotalSelected, Context.ItemSwitchDescriptionSelected
                                    TaskIndice = DetailedValues(RowInDetailed, 0).Text
                                    DetailedFirstRowSelected = RowInDetailed
                                Case Context.GroupTotalSelected, Context.DescriptionItemSelected, Context.UnitItemSelected, Context.DescriptionCellSelected, Context.UnitCellSelected
                                    If frmEstimate.AllInParentEnabled Then
                                        TaskIndice = DetailedValues(RowInDetailed, 0).Text
                                        DetailedFirstRowSelected = RowInDetailed
                                    End If
                            End Select
                        End If
                        If ExpandedWorksheet.Cells(RowInDetailed, ColumnDesc).Locked Then
                            If Len(TaskIndice) = 24 Then
                                Dim ti As New TaskInfo
                                Dim tm As New TaskMask
                                tm.ReturnNone()
                                tm.DataMemo = True
                                ti.TaskMaskObject = tm
                                ti.UseTaskMask = True
                                ti.DataMemo = GetBytes2Write2BoqMemo(DetailedFirstRowSelected, 0, ColumnDesc, "", "", "")
                                clUndo.WriteTaskInfo(ti, TaskIndice, False, False, True)
                            End If
                            TaskIndice = ""
                        End If
                        ' Only rows that are inside both an open block and the selection are
                        ' aligned, on the description column and each language description column.
                        If TaskIndice <> "" AndAlso RowInDetailed >= Selection.Row And RowInDetailed <= (Selection.Row + Selection.RowCount - 1) Then
                            ExpandedWorksheet.Cells(RowInDetailed, ColumnDesc).HorizontalAlignment = HorAlign
                            For Each iCol As Integer In ColumnDescLanguages.Keys
                                ExpandedWorksheet.Cells(RowInDetailed, iCol).HorizontalAlignment = HorAlign
                            Next
                        End If
                    Next

                    clUndo.CommitTransaction(Nothing)
                Catch ex As Exception
                    clUndo.RollBackTransaction()
                    MyError(ex, True)
                Finally
                    ExpandedWorksheet.Protect("")
                End Try
            Case Else
                Select Case GetContext2(Nothing, False, False)
                    Case Context.FreeAreaDescription
                        HorAlignUser(HorAlign, Nothing)
                    Case Context.FreeAreaOnDescription
                        ' Over a description row, alignment is applied only when the active cell
                        ' is in the description column or a language description column, and only
                        ' the main description cell receives it. Any other column leaves the row
                        ' unchanged.
                        If wbView.ActiveCell.Column = ColumnDesc OrElse ColumnDescLanguages.ContainsKey(wbView.ActiveCell.Column) Then
                            Dim rngDescription As SpreadsheetGear.IRange = ExpandedWorksheet.Cells(wbView.ActiveCell.Row, ColumnDesc)

                            HorAlignUser(HorAlign, rngDescription)

                            If wbView.ActiveCell.Row = CondensedValues(2, 228).Number - 1 Then
                                ApplyPoliceByLevel(14)
                            Else
                                ApplyPoliceByLevel(12)
                            End If
                            ApplyFonts(FontTypes.Totals, FontSelections.All, False)
                        End If


                End Select
        End Select

        ' Unlike Font, this method refreshes the ribbon before saving the column formatting, after
        ' every branch that did not exit early.
        AdaptRibbon()
        SaveSelectedColumnsFormatting(Nothing)
    End Sub
End Class
End Namespace
