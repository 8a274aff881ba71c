' Handles column-level editing and view closing for a report worksheet: background colouring,
' inserting, deleting and moving columns, restoring a saved position, tearing the view down,
' copying layout rows into a hidden sheet and choosing how to save the profile. Every column edit
' is applied first to ExpandedWorksheet and then, with column indices lowered by 26, to the
' header, next, option, bottom and WBS bottom sheets held by clPageBreak, so all six stay aligned.
' Edits run between Unprotect and a Protect in a Finally block, and the column moves also set
' State to Busy so a second move cannot start during one. After a structural change,
' FillColumnTables runs before RepaginateAll or SaveProfile plus ReFill.
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear

Imports MelneRia
Imports LorsaTro.Data
Imports System.Linq
Imports LorsaTro.Common.Protection
Imports LorsaTro.Common
Imports Ixdaza.Macro

Namespace Quick_Devis.NET

Partial Public MustInherit Class clReports
    Inherits clReportsBase
    Implements ISpecialCommands


    ''' <summary>
    ''' Converteert het geselecteerde bereik een kleur
    ''' </summary>
    Friend Overrides Sub BackgroundColor(ByVal color As System.Drawing.Color)
        ' Total rows take their own path: only the grand total row may be coloured, and its
        ' formatting is then stored in the profile and applied through FormatAllTotalRows; any
        ' other total row gets an information message and stays unchanged.
        Try
            Unprotect()
            Dim rng As IRange = wbView.RangeSelection
            If IsTotalRow(rng) Then
                If IsGrandTotalRow(rng) Then
                    If commandLauncher.ExcelBackcolor(rng, color) Then
                        StoreTotalFormattingInProfile(rng)
                        FormatAllTotalRows()
                    End If
                Else
                    MsgBox(My.Resources.Resources.BackgroundColorNotAllowed, MsgBoxStyle.Information, My.Resources.Resources.General_Information)
                End If
            Else
                ' Outside total rows the selection is clipped by GetValidRange, so only rows in
                ' the allowed report areas are coloured; a Nothing result means nothing colourable
                ' was selected and the method does nothing.
                rng = GetValidRange(ValidRangeType.AllExceptFreeArea)
                If rng IsNot Nothing Then

                    If commandLauncher.ExcelBackcolor(rng, color) Then
                        ' A full SaveProfile and ReFill is used when colouring by makers, groups
                        ' or base is on, or when the report is not of the WBS/CoC type; in the
                        ' remaining case only the headers are repainted.
                        If ReportSettings.ReportColorMakers Or ReportSettings.ReportColorGroups Or ReportSettings.ReportColorBase Or Not ReportSettings.ReportTypeIsWBSOrCoC Then

                            'Als de achtergrondkleur de tussentitels beïnvloedt is een herfilling nodig
                            SaveProfile()
                            ReFill()
                        Else
                            RepaintHeaders()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        Finally
            ' Protect sits in Finally so the sheet is protected again even when ExcelBackcolor,
            ' ReFill or the repaint throws.
            Protect()
        End Try
    End Sub

    ''' <summary>
    ''' Clips a range, by default the current selection, to the rows that may be edited. Returns
    ''' Nothing when frmEstimate is Nothing, when no area markers are set, or when nothing of the
    ''' range remains. Outside location "R" no row limit applies and only the UsedRange intersection
    ''' is done.
    ''' </summary>
    Friend Overridable Function GetValidRange(ByVal Rangetype As ValidRangeType, Optional ByVal Range As SpreadsheetGear.IRange = Nothing) As SpreadsheetGear.IRange
        If frmEstimate Is Nothing Then Return Nothing

        If Range Is Nothing Then
            'Wanneer er geen specifiek bereik wordt meegegeven, nemen we de huidige selectie
            Range = wbView.RangeSelection
        End If

        Select Case frmEstimate.WhereAmI
            ' The row limits come from the clPageBreak.Rows markers, where a value of 0 counts as
            ' not set; the range built in InvalidRange is the set of rows the selection is
            ' intersected with, so these are the rows that remain.
            Case "R"
                Dim InvalidRange As SpreadsheetGear.IRange = Nothing
                With clPageBreak.Rows
                    Select Case Rangetype
                        Case ValidRangeType.AllExceptFreeArea
                            ' AllExceptFreeArea keeps rows from StartNormalArea through
                            ' EndTotalHeader plus the optional area; an optional area with a start
                            ' but no end runs to the last used row. Example: StartNormalArea 5,
                            ' EndTotalHeader 40, StartOptionalArea 45, EndOptionalArea 0 and 60
                            ' used rows keep rows 5–40 and 45–59.
                            If .EndTotalHeader > 0 Then
                                InvalidRange = ExpandedWorksheet.Range(.StartNormalArea, 0, .EndTotalHeader, 0).EntireRow
                                If .EndOptionalArea > 0 Then
                                    InvalidRange = InvalidRange.Union(ExpandedWorksheet.Range(.StartOptionalArea, 0, .EndOptionalArea, 0).EntireRow)
                                ElseIf .StartOptionalArea > 0 Then
                                    InvalidRange = InvalidRange.Union(ExpandedWorksheet.Range(.StartOptionalArea, 0, ExpandedWorksheet.UsedRange.RowCount - 1, 0).EntireRow)
                                End If
                            ' Without an end marker, everything from StartNormalArea to the last
                            ' used row is kept; with no start marker either, no row is valid and
                            ' Nothing is returned.
                            ElseIf .StartNormalArea > 0 Then
                                InvalidRange = ExpandedWorksheet.Range(.StartNormalArea, 0, ExpandedWorksheet.UsedRange.RowCount - 1, 0).EntireRow
                            Else
                                Return Nothing
                            End If

                        ' Same pattern as above, except that the first block ends at EndNormalArea
                        ' instead of EndTotalHeader, so total header rows are excluded.
                        Case ValidRangeType.NormalRowsAndSubTotals
                            If .EndNormalArea > 0 Then
                                InvalidRange = ExpandedWorksheet.Range(.StartNormalArea, 0, .EndNormalArea, 0).EntireRow
                                If .EndOptionalArea > 0 Then
                                    InvalidRange = InvalidRange.Union(ExpandedWorksheet.Range(.StartOptionalArea, 0, .EndOptionalArea, 0).EntireRow)
                                ElseIf .StartOptionalArea > 0 Then
                                    InvalidRange = InvalidRange.Union(ExpandedWorksheet.Range(.StartOptionalArea, 0, ExpandedWorksheet.UsedRange.RowCount - 1, 0).EntireRow)
                                End If
                            ElseIf .StartNormalArea > 0 Then
                                InvalidRange = ExpandedWorksheet.Range(.StartNormalArea, 0, ExpandedWorksheet.UsedRange.RowCount - 1, 0).EntireRow
                            Else
                                Return Nothing
                            End If

                    End Select
                End With

                ' When the selection lies wholly outside the kept rows the intersection is empty,
                ' Range becomes Nothing and the check below returns Nothing.
                If InvalidRange IsNot Nothing Then Range = Range.Intersect(InvalidRange)
        End Select

        If Range Is Nothing Then Return Nothing

        ' The final intersection with UsedRange drops the parts of whole-row or whole-column
        ' selections that lie beyond the data.
        Return Range.Intersect(Range.Worksheet.UsedRange)
    End Function

    ''' <summary>
    ''' Als de gebruiker eigen teksten voor totalen kan invullen in Scheduler, moet een kolom apart invoegen mogelijk zijn
    ''' </summary>
    ''' <returns><see cref="String.Empty"/> als dit niet mogelijk is, een niet-<see cref="String.Empty"/> string met een naam van de kolom om in te voegen als het toevoegen mogelijk is.</returns>
    Protected Overridable Function CheckInsertionOfSpecialColumn(ByVal ColumnID As String) As String
        ' Returning an empty string makes InsertColumns stop whenever a ColumnID is passed, unless
        ' a derived class overrides this to return a column name.
        Return ""
    End Function

    ''' <summary>
    ''' Invoegen van een of meerdere kolommen
    ''' </summary>
    Friend Overrides Sub InsertColumns(Optional ByVal ColumnID As String = "")
        ' Multi-area selections are ignored, since one contiguous block of columns is inserted.
        If wbView.RangeSelection.AreaCount > 1 Then Return
        ' The column count after insertion is capped at 1000; for example MaxCol 995 with 6
        ' selected columns gives 1001 and shows the limit message.
        If MaxCol + wbView.RangeSelection.ColumnCount > 1000 Then
            MsgBox(My.Resources.Resources.BoQ_Msg_NumberOfColumnsIsLimited, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Return
        End If
        ' A special column ID is checked and possibly replaced by CheckInsertionOfSpecialColumn;
        ' an empty reply cancels the insert.
        If ColumnID <> "" Then
            ColumnID = CheckInsertionOfSpecialColumn(ColumnID)
            If ColumnID = "" Then Return
        End If

        ' Col1 and Col2 index the helper sheets, whose columns sit 26 lower than in
        ' ExpandedWorksheet: selecting columns 30–31 there gives Col1 4 and Col2 5.
        Dim Col1 As Integer = wbView.RangeSelection.Column - 26
        Dim Col2 As Integer = Col1 + wbView.RangeSelection.ColumnCount - 1
        Try
            Unprotect()
            Dim MergeDict As New Dictionary(Of Integer, Boolean)
            ' The selected column is passed with True here, where DeleteColumns passes False; when
            ' CheckIfMergedInHeaders returns True the insert is abandoned via Return, so the
            ' reselection at the end is skipped.
            MergeDict.Add(wbView.RangeSelection.Column, True)
            If CheckIfMergedInHeaders(MergeDict) Then Return
            ' The helper sheets are only changed when the insert into ExpandedWorksheet succeeds,
            ' so the same columns are added to all six sheets or to none.
            If commandLauncher.ExcelInsertSpecialMergedCells(ExpandedWorksheet.Cells(0, Col1 + 26, 0, Col2 + 26).EntireColumn, ColumnID) Then
                commandLauncher.ExcelInsertSpecialMergedCells(clPageBreak.HeaderSheet.Cells(0, Col1, 0, Col2).EntireColumn, ColumnID)
                commandLauncher.ExcelInsertSpecialMergedCells(clPageBreak.NextSheet.Cells(0, Col1, 0, Col2).EntireColumn, ColumnID)
                commandLauncher.ExcelInsertSpecialMergedCells(clPageBreak.OptionSheet.Cells(0, Col1, 0, Col2).EntireColumn, ColumnID)
                commandLauncher.ExcelInsertSpecialMergedCells(clPageBreak.BottomSheet.Cells(0, Col1, 0, Col2).EntireColumn, ColumnID)
                commandLauncher.ExcelInsertSpecialMergedCells(clPageBreak.WBSBottomSheet.Cells(0, Col1, 0, Col2).EntireColumn, ColumnID)
                wbView.RangeSelection = ExpandedWorksheet.Cells(0, Col1 + 26, 0, Col2 + 26).EntireColumn

                ' The column tables are rebuilt first so that the repagination or refill below
                ' works from the new column layout.
                FillColumnTables()

                If ColumnID = "" Then
                    'Niets gaat veranderen aan de binnenkolommen, dus een eenvoudige repaginate volstaat
                    RepaginateAll()
                Else
                    ' A special column changes the titles, so the native column titles are rebuilt
                    ' and the profile saved before ReFill reads it back.
                    NativeColumnTitles(False, False, False)
                    SaveProfile()
                    ReFill()
                End If
            End If
        Catch ex As Exception
            ' The partial-merge case is recognised only by the exception message text and shown as
            ' a warning instead of going to MyError; a different message wording would route it to
            ' the generic handler.
            If ex.Message.Contains("Operation is not valid for a partial merged cell") Then
                MsgBox(My.Resources.Resources.InsertNotPossibleOnColumnWithPartialMergedCell_Report, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Else
                MyError(ex, True)
            End If
        Finally
            Protect()
        End Try


        ' Reached after a completed insert, a refused ExcelInsertSpecialMergedCells or a caught
        ' exception, but not after the merge-check Return.
        wbView.RangeSelection = ExpandedWorksheet.Cells(0, Col1 + 26, 0, Col2 + 26).EntireColumn

    End Sub

    ''' <summary>
    ''' Empty in this class; the ISpecialCommands entry point that derived classes can override.
    ''' </summary>
    Friend Overridable Sub InsertColumnsSpecial(ByVal InsertedRange As SpreadsheetGear.IRange, ByVal ColumnID As String) Implements ISpecialCommands.InsertColumnsSpecial
    End Sub

    ''' <summary>
    ''' Verwijderen van een of meerdere kolommen 
    ''' </summary>
    Friend Overrides Sub DeleteColumns()
        ' DeleteColumnsAllowed always returns True in this class; a derived False shows the
        ' message below and deletes nothing.
        If DeleteColumnsAllowed() Then
            Try
                Unprotect()
                Dim Col1 As Integer = wbView.RangeSelection.Column - 26
                Dim Col2 As Integer = Col1 + wbView.RangeSelection.ColumnCount - 1
                Dim MergeDict As New Dictionary(Of Integer, Boolean)
                MergeDict.Add(wbView.RangeSelection.Column, False)
                If CheckIfMergedInHeaders(MergeDict) Then Return
                ' ExpandedWorksheet uses the special merged-cell delete, the helper sheets the
                ' plain one; the helper sheets are only touched when the first delete succeeds.
                If commandLauncher.ExcelDeleteSpecialMergedCells(ExpandedWorksheet.Cells(0, Col1 + 26, 0, Col2 + 26).EntireColumn) Then
                    commandLauncher.ExcelDeleteMergedCells(clPageBreak.HeaderSheet.Cells(0, Col1, 0, Col2).EntireColumn)
                    commandLauncher.ExcelDeleteMergedCells(clPageBreak.NextSheet.Cells(0, Col1, 0, Col2).EntireColumn)
                    commandLauncher.ExcelDeleteMergedCells(clPageBreak.OptionSheet.Cells(0, Col1, 0, Col2).EntireColumn)
                    commandLauncher.ExcelDeleteMergedCells(clPageBreak.BottomSheet.Cells(0, Col1, 0, Col2).EntireColumn)
                    commandLauncher.ExcelDeleteMergedCells(clPageBreak.WBSBottomSheet.Cells(0, Col1, 0, Col2).EntireColumn)

                    FillColumnTables()

                    ' Header titles on row 0 are unmerged and merged again so their merges are
                    ' rebuilt for the reduced set of columns.
                    UnMergeHeaderTitles(0)
                    MergeHeaderTitles(0)

                    ' Unlike a plain insert, a delete always saves the profile and refills.
                    SaveProfile()
                    ReFill()
                End If

                ' The same column indices are selected again, which after the delete hold the
                ' columns that followed the removed block.
                wbView.RangeSelection = ExpandedWorksheet.Cells(0, Col1 + 26, 0, Col2 + 26).EntireColumn
            Catch ex As Exception
                MyError(ex, True)
            Finally
                Protect()
            End Try
        Else
            MsgBox(My.Resources.Resources.QuantityCannotBeRemoved, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
        End If
    End Sub

    Friend Overridable Function DeleteColumnsAllowed() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Invoegen van een algemene rij of kolom
    ''' </summary>
    Friend Overrides Sub InsertGeneral()
        ' Only whole-column selections are handled; a row or cell selection does nothing.
        If wbView.RangeSelection.IsEntireColumns Then
            InsertColumns()
        End If
    End Sub

    ''' <summary>
    ''' Verwijderen van een algemene rij of kolom
    ''' </summary>
    Friend Overrides Sub DeleteGeneral()
        ' Same whole-column rule as InsertGeneral.
        If wbView.RangeSelection.IsEntireColumns Then
            DeleteColumns()
        End If
    End Sub

    ''' <summary>
    ''' Verschuiven van een kolom naar rechts
    ''' </summary>
    Friend Overrides Sub ColumnsRight(ByVal range As IRange, ByVal NoUndoHandling As Boolean)

        ' Nothing happens while State is not Idle, and only a single column in one area may be
        ' moved.
        If State <> ClassState.Idle Then Return
        If range.AreaCount > 1 Or range.ColumnCount > 1 Then
            MsgBox(My.Resources.Resources.Minutes_Msg_MoveColumnsOnSingleColumn, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Return
        End If

        Dim NrColumns = 1
        range = range.EntireColumn
        Dim ThisColumn As Integer = range.Column

        ' ColumnToTheRight is the insertion position after the neighbour, advanced past hidden
        ' columns by the loop. Example: moving column 30 with 31 and 32 hidden starts at 32, tests
        ' 31, 32 and 33, and stops at 34 when 33 is visible.
        Dim ColumnToTheRight As Integer = ThisColumn + NrColumns + 1

        'Controleer of de rechteraanpalende kolom niet verborgen is
        For ColumnToTheRight = ColumnToTheRight To MaxCol + 1
            ' If no visible column is found, the For variable ends at MaxCol + 2, which the check
            ' below treats as having no room to move.
            If Not ExpandedWorksheet.Range(0, ColumnToTheRight - 1).EntireColumn.Hidden Then Exit For
        Next
        'is de te verschuiven kolom één van de laatste die kan verschoven worden?
        If ColumnToTheRight > MaxCol + 1 Then Return

        'Maak of de selectie
        Dim RangeSelect As SpreadsheetGear.IRange = wbView.RangeSelection
        ' The scroll row of the last pane is saved so the view returns to the same rows after the
        ' move and repagination.
        Dim pane As Integer = wbView.ActiveWorksheetWindowInfo.Panes.Count - 1
        Dim ScrollRow As Integer = wbView.ActiveWorksheetWindowInfo.Panes(pane).ScrollRow

        ' State is checked again and set to Busy; the Finally block always sets it back to Idle.
        If State <> ClassState.Idle Then Return
        State = ClassState.Busy

        Try
            Unprotect()

            ' Captures the current tab, selection and active cell, paired with SetPosition as the
            ' undo and redo callback.
            Call GetPositionInfo()

            ' Both the target neighbour (True) and the moved column (False) are checked for header
            ' merges before anything moves.
            Dim MergeDict As New Dictionary(Of Integer, Boolean)
            MergeDict.Add(ColumnToTheRight, True)
            MergeDict.Add(ThisColumn, False)
            If CheckIfMergedInHeaders(MergeDict) Then Return

            ' ExpandedWorksheet moves first and the helper sheets only follow if that succeeds;
            ' each helper sheet uses the same positions lowered by 26, and a failure stops the
            ' chain, leaving earlier sheets already moved.
            If Not MoveColumnsRight(ExpandedWorksheet, ColumnToTheRight, NrColumns, range, ThisColumn) Then Return

            ' StartCol and EndCol give the moved column in helper-sheet indexing; with one column
            ' they are equal.
            Dim StartCol As Integer = range.Column - 26
            Dim EndCol As Integer = range.Column + range.ColumnCount - 1 - 26
            If Not MoveColumnsRight(clPageBreak.HeaderSheet, ColumnToTheRight - 26, NrColumns, clPageBreak.HeaderSheet.Cells(0, StartCol, 0, EndCol).EntireColumn, ThisColumn - 26) Then Return
            If Not MoveColumnsRight(clPageBreak.NextSheet, ColumnToTheRight - 26, NrColumns, clPageBreak.NextSheet.Cells(0, StartCol, 0, EndCol).EntireColumn, ThisColumn - 26) Then Return
            If Not MoveColumnsRight(clPageBreak.OptionSheet, ColumnToTheRight - 26, NrColumns, clPageBreak.OptionSheet.Cells(0, StartCol, 0, EndCol).EntireColumn, ThisColumn - 26) Then Return
            If Not MoveColumnsRight(clPageBreak.BottomSheet, ColumnToTheRight - 26, NrColumns, clPageBreak.BottomSheet.Cells(0, StartCol, 0, EndCol).EntireColumn, ThisColumn - 26) Then Return
            If Not MoveColumnsRight(clPageBreak.WBSBottomSheet, ColumnToTheRight - 26, NrColumns, clPageBreak.WBSBottomSheet.Cells(0, StartCol, 0, EndCol).EntireColumn, ThisColumn - 26) Then Return

            FillColumnTables()
            RepaginateAll()

        Catch ex As Exception
            MyError(ex, True)
        Finally
            ' FillColumnTables runs again in Finally, so the tables follow whatever state the
            ' sheets ended in, also after an exception or an early Return.
            FillColumnTables()
            Protect()
            State = ClassState.Idle

        End Try

        Dim Row As Integer = 0
        ' After the move the column sits just left of ColumnToTheRight; with the 34 from the
        ' example above it is now column 33, which becomes the active cell on row 0.
        RangeSelect = ExpandedWorksheet.Cells(Row, CInt(ColumnToTheRight - NrColumns))
        Dim rng As SpreadsheetGear.IRange = ExpandedWorksheet.Cells(Row, CInt(ColumnToTheRight - NrColumns), Row, ColumnToTheRight - 1).EntireColumn
        ' The selection spans the whole moved column, with its row-0 cell as the active cell.
        wbView.ActiveWorksheetWindowInfo.SetSelection(rng, RangeSelect, 0)

        wbView.ActiveWorksheetWindowInfo.SetSelection(rng, RangeSelect, 0)

        ' Restores the scroll row saved before the move.
        wbView.ActiveWorksheetWindowInfo.Panes(pane).ScrollRow = ScrollRow

    End Sub

    ''' <summary>
    ''' Verschuiven van een bereik naar rechts
    ''' </summary>
    ''' <param name="wsheet">Het werkblad</param>
    ''' <param name="Column">De positie van de kolom waar ingevoegd wordt </param>
    ''' <param name="NrColumns">Het aantal te verschuiven kolommen </param>
    ''' <param name="range">Het te verschuiven bereik </param>
    ''' <returns>True als de actie succesvol was.</returns>
    Private Function MoveColumnsRight(ByVal wsheet As IWorksheet, ByVal Column As Integer, ByVal NrColumns As Integer, ByVal range As IRange, ByVal originalColumn As Integer) As Boolean
        ' On helper sheets the row-0 titles are unmerged before the move and merged again
        ' afterwards, whatever the move returns; ExpandedWorksheet is moved as it stands.
        If Not wsheet Is ExpandedWorksheet Then MergeOrUnmergeTitels(wsheet, False, 0)
        Dim result As Boolean = commandLauncher.ExcelMoveColumnRight(wsheet, Column, NrColumns, range, originalColumn)
        If Not wsheet Is ExpandedWorksheet Then MergeOrUnmergeTitels(wsheet, True, 0)
        Return result
    End Function

    ''' <summary>
    ''' Verschuiven van een kolom naar links
    ''' </summary>
    Friend Overrides Sub ColumnsLeft(ByVal range As IRange, ByVal NoUndoHandling As Boolean)

        ' Mirrors ColumnsRight: the same single-column rule, Busy state, merge check and sheet
        ' order, moving towards lower columns.
        If State <> ClassState.Idle Then Return
        If range.AreaCount > 1 Or range.ColumnCount > 1 Then
            MsgBox(My.Resources.Resources.Minutes_Msg_MoveColumnsOnSingleColumn, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Return
        End If

        Dim NrColumns = 1
        range = range.EntireColumn
        Dim ThisColumn As Integer = range.Column

        ' The search walks left from the neighbour, skipping hidden columns, and stops at 26, the
        ' lowest column a column can move to. Example: moving 30 with 29 hidden and 28 visible
        ' gives ColumnToTheLeft 28.
        Dim ColumnToTheLeft As Integer = ThisColumn - 1

        'Controleer of de linkeraanpalende kolom niet verborgen is
        For ColumnToTheLeft = ColumnToTheLeft To 26 Step -1
            ' If every column down to 26 is hidden, the loop ends with ColumnToTheLeft 25 and the
            ' check below returns.
            If Not ExpandedWorksheet.Range(0, ColumnToTheLeft).EntireColumn.Hidden Then Exit For
        Next
        'is de te verschuiven kolom één van de laatste die kan verschoven worden?
        If ColumnToTheLeft < 26 Then Return

        'Maak of de selectie
        Dim RangeSelect As SpreadsheetGear.IRange = wbView.RangeSelection
        Dim pane As Integer = wbView.ActiveWorksheetWindowInfo.Panes.Count - 1
        Dim ScrollRow As Integer = wbView.ActiveWorksheetWindowInfo.Panes(pane).ScrollRow

        If State <> ClassState.Idle Then Return
        State = ClassState.Busy

        Try
            Unprotect()

            GetPositionInfo()

            Dim MergeDict As New Dictionary(Of Integer, Boolean)
            MergeDict.Add(ColumnToTheLeft, True)
            MergeDict.Add(ThisColumn, False)
            If CheckIfMergedInHeaders(MergeDict) Then Return

            ' Unlike the right move, ColumnToTheLeft is the visible neighbour itself, whose
            ' position the moved column takes.
            If Not MoveColumnsLeft(ExpandedWorksheet, ColumnToTheLeft, NrColumns, range, ThisColumn) Then Return
            Dim StartCol As Integer = range.Column - 26
            Dim EndCol As Integer = range.Column + range.ColumnCount - 1 - 26
            If Not MoveColumnsLeft(clPageBreak.HeaderSheet, ColumnToTheLeft - 26, NrColumns, clPageBreak.HeaderSheet.Cells(0, StartCol, 0, EndCol).EntireColumn, ThisColumn - 26) Then Return
            If Not MoveColumnsLeft(clPageBreak.NextSheet, ColumnToTheLeft - 26, NrColumns, clPageBreak.NextSheet.Cells(0, StartCol, 0, EndCol).EntireColumn, ThisColumn - 26) Then Return
            If Not MoveColumnsLeft(clPageBreak.OptionSheet, ColumnToTheLeft - 26, NrColumns, clPageBreak.OptionSheet.Cells(0, StartCol, 0, EndCol).EntireColumn, ThisColumn - 26) Then Return
            If Not MoveColumnsLeft(clPageBreak.BottomSheet, ColumnToTheLeft - 26, NrColumns, clPageBreak.BottomSheet.Cells(0, StartCol, 0, EndCol).EntireColumn, ThisColumn - 26) Then Return
            If Not MoveColumnsLeft(clPageBreak.WBSBottomSheet, ColumnToTheLeft - 26, NrColumns, clPageBreak.WBSBottomSheet.Cells(0, StartCol, 0, EndCol).EntireColumn, ThisColumn - 26) Then Return

            FillColumnTables()
            RepaginateAll()

        Catch ex As Exception
            MyError(ex, True)
        Finally
            FillColumnTables()
            Protect()
            State = ClassState.Idle

        End Try

        Dim Row As Integer = 0
        ' The moved column now occupies ColumnToTheLeft, 28 in the example above, so the selection
        ' and active cell are placed there.
        RangeSelect = ExpandedWorksheet.Cells(Row, ColumnToTheLeft)
        Dim rng As SpreadsheetGear.IRange = ExpandedWorksheet.Cells(Row, ColumnToTheLeft, Row, ColumnToTheLeft + NrColumns - 1).EntireColumn
        wbView.ActiveWorksheetWindowInfo.SetSelection(rng, RangeSelect, 0)
        wbView.ActiveWorksheetWindowInfo.SetSelection(rng, RangeSelect, 0)

        wbView.ActiveWorksheetWindowInfo.Panes(pane).ScrollRow = ScrollRow

    End Sub

    ''' <summary>
    ''' Same merge handling as MoveColumnsRight, but calling ExcelMoveColumnLeft.
    ''' </summary>
    Private Function MoveColumnsLeft(ByVal wsheet As IWorksheet, ByVal Column As Integer, ByVal NrColumns As Integer, ByVal range As IRange, ByVal originalColumn As Integer) As Boolean
        If Not wsheet Is ExpandedWorksheet Then MergeOrUnmergeTitels(wsheet, False, 0)
        Dim result As Boolean = commandLauncher.ExcelMoveColumnLeft(wsheet, Column, NrColumns, range, originalColumn)
        If Not wsheet Is ExpandedWorksheet Then MergeOrUnmergeTitels(wsheet, True, 0)
        Return result
    End Function

    ''' <summary>
    ''' Builds a snapshot of the current tab, selection and active cell, with SetPosition as both
    ''' undo and redo callback so either direction returns to this view.
    ''' </summary>
    Private Function GetPositionInfo() As clUndoBase2.PositionInfo
        Return New clUndoBase2.PositionInfo With _
                   {
                       .UndoFunction = AddressOf SetPosition,
                       .RedoFunction = AddressOf SetPosition,
                       .SelectedTab = frmEstimate.TabControl1.SelectedIndex,
                       .SelectedRange = wbView.RangeSelection,
                       .SelectedCell = wbView.ActiveCell
                   }
    End Function

    ''' <summary>
    ''' Switches to the saved tab and rebinds wbView to the reports view before rebuilding, so the
    ''' restore works on the reports sheet; the selection and active cell are only restored after
    ''' Protect and EndUpdate.
    ''' </summary>
    Private Sub SetPosition(ByVal Pos_Info As clUndoBase2.PositionInfo)
        With Pos_Info
            frmEstimate.TabControl1.SelectedIndex = .SelectedTab
            wbView = frmEstimate.wbViewReports
            wbView.SelectAndBringToFront()
            Try
                ' BeginUpdate is paired with EndUpdate in Finally, so the view is not left in
                ' update mode if repagination throws.
                wbView.BeginUpdate()

                Unprotect()
                FillColumnTables()
                Repaginate(True)

            Catch ex As Exception
                MyError(ex, True)
            Finally
                Protect()
                wbView.EndUpdate()

            End Try

            wbView.RangeSelection = .SelectedRange
            .SelectedCell.Activate()

        End With
    End Sub


    ''' <summary>
    ''' Empty in this class; BackgroundColor calls it after colouring the grand total row.
    ''' </summary>
    Friend Overridable Sub FormatAllTotalRows() Implements ISpecialCommands.FormatAllTotalRows
        'Do nothing
    End Sub

    ''' <summary>
    ''' Afsluiten van scherm sheet
    ''' </summary>
    Friend Overrides Sub CloseView(Optional ByVal LeaveEditingMode As Boolean = True)
        ' Editing mode is only left when the view was initialized and the caller asks for it; the
        ' default does so.
        If Initialized Then
            If LeaveEditingMode Then StartEditEndEdit(False)
        End If
        DisposePager()

        ' The pager is disposed and the fill state reset before the workbook set is replaced.
        EngineVars.State = EFillState.Idle

        If MyGuiConnector IsNot Nothing Then MyGuiConnector.DisconnectOnlyNativeCommands()

        ' A final calculation runs on the old workbook set before it is switched to manual
        ' calculation and detached.
        wbView.ActiveWorkbookSet.Calculate()
        wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual

        ' wbView gets a new workbook set from the factory without the custom functions, which is
        ' why they are added again below.
        wbView.ActiveWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet()
        wbView.BackgroundCalculation = False

        Try
            ' Any exception while adding functions or rebuilding is swallowed, so closing always
            ' continues to clear clPageBreak.
            wbView.ActiveWorkbookSet.Add(New QDAPI.MultiLang(estimate.MyAPI))
            wbView.ActiveWorkbookSet.Add(New QDAPI.Num2Words(estimate.MyAPI))
            wbView.ActiveWorkbookSet.Add(New TotalFromColumn(Me))


            wbView.ActiveWorkbookSet.Add(New QDAPI.GetVariableFromProgress(estimate))
            wbView.ActiveWorkbookSet.Add(New QDAPI.GetVariableFromVersion(estimate))
            wbView.ActiveWorkbookSet.Add(New QDAPI.GetVersionID(estimate))

            'Forceer een rebuild van de functions, de lijst mag dan wel compleet zijn, na het uithalen van het boek, is er een remove gebeurd waardoor Calculate aan de functies niet meer werkt.
            wbView.ActiveWorkbookSet.CalculateFullRebuild()
        Catch ex As Exception
        End Try

        ' After this, clPageBreak and its helper sheets cannot be reached until it is set again,
        ' and the paging label is emptied.
        clPageBreak = Nothing

        AdaptPagingLabelText("")

    End Sub

    ''' <summary>
    ''' Copies a layout template into clPageBreak.HiddenSheet: rows 0–9 of ExpandedWorksheet with
    ''' content and formats, the column widths, and the formats of FirstRowInExpanded into rows 10
    ''' and 11.
    ''' </summary>
    Private Sub WriteHiddenSheet()
        clPageBreak.HiddenSheet.UsedRange.Clear()
        ' Columns 0–1000 are unhidden after clearing, after the content paste and after the width
        ' paste, so the hidden sheet ends with all of them visible.
        clPageBreak.HiddenSheet.Cells(0, 0, 9, 1000).EntireColumn.Hidden = False
        ExpandedWorksheet.Cells(0, 0, 9, MaxCol).Copy(clPageBreak.HiddenSheet.Cells(0, 0, 9, MaxCol), PasteType.All, PasteOperation.None, False, False)
        clPageBreak.HiddenSheet.Range(0, 0, 9, 1000).EntireColumn.Hidden = False

        ExpandedWorksheet.Range(0, 0, 0, MaxCol).EntireColumn.Copy(clPageBreak.HiddenSheet.Range(0, 0, 0, MaxCol).EntireColumn, PasteType.ColumnWidths, PasteOperation.None, False, False)
        clPageBreak.HiddenSheet.Range(0, 0, 9, 1000).EntireColumn.Hidden = False

        ' Widths are also copied one by one for columns 0 to MaxCol, after the ColumnWidths paste
        ' above.
        For Index As Integer = 0 To MaxCol
            clPageBreak.HiddenSheet.Cells(0, Index).ColumnWidth = ExpandedWorksheet.Cells(0, Index).ColumnWidth
        Next

        ' One source row is pasted as formats into the two target rows 10 and 11, so both receive
        ' that row's formats.
        ExpandedWorksheet.Cells(FirstRowInExpanded, 0, FirstRowInExpanded, MaxCol).Copy(clPageBreak.HiddenSheet.Cells(10, 0, 11, MaxCol), PasteType.Formats, PasteOperation.None, False, False)

        ' The borders below row 10, above row 11 and below row 11 are cleared, while the rest of
        ' the copied formatting stays.
        clPageBreak.HiddenSheet.Cells(10, 0, 10, MaxCol).Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.None
        clPageBreak.HiddenSheet.Cells(11, 0, 11, MaxCol).Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.None
        clPageBreak.HiddenSheet.Cells(11, 0, 11, MaxCol).Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.None

    End Sub

    ''' <summary>
    ''' More than one part means a multi-report, saved with SaveMultiProfile; otherwise SaveProfile
    ''' is used. Example: NrParts 1 uses SaveProfile, NrParts 3 uses SaveMultiProfile, and with an
    ''' empty filename LastReportIsMultiReport is set to False or True to match.
    ''' </summary>
    Friend Overrides Sub SaveProfileOrMultiProfile(Optional ByVal filename As String = "")
        If MultiReport.NrParts > 1 Then
            SaveMultiProfile(filename)
            'Enkel opslaan als type als altijd via het standaard dialoogvenster
            If filename = "" Then MyAPI.MainSettings.LastReportIsMultiReport = True
        Else
            SaveProfile(filename)
            'Enkel opslaan als type als altijd via het standaard dialoogvenster
            If filename = "" Then MyAPI.MainSettings.LastReportIsMultiReport = False
        End If

    End Sub

End Class
End Namespace
