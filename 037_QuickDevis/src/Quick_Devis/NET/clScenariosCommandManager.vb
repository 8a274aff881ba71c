' Customises SpreadsheetGear's command handling for a worksheet in which each column is either a
' formula column or a values column, according to the text in row 0. Copy only remembers the
' source range, and paste special does the real work. It widens the target to the copied size,
' saves the target's formulas on a bounded undo stack, pastes, and then rebuilds each formula
' column from its cell at the starting data row. Undo and Redo move snapshots between two
' array-based stacks. Each one first saves the current contents on the opposite stack, then
' restores formulas, merged headings, scroll position and selection, and refreshes header
' comments. Execute empties both stacks and starts the timer when a cell entry lands on a
' validated cell.
Imports SpreadsheetGear
Imports SpreadsheetGear.Commands
Imports SpreadsheetGear.Windows.Forms
Imports CommonResources = My.Resources.Resources

Namespace Quick_Devis.NET
    Public Class clScenariosCommandManager
        Inherits CommandManager

        ''' <summary>
        ''' Only touched by Execute, which enables it after an entry into a validated cell.
        ''' </summary>
        Private _theTimer As Timer
        Private _theSheet As IWorksheet
        Private _theView As WorkbookView
        ''' <summary>
        ''' Used relative to a merged heading range to pick the row whose columns are grouped or
        ''' ungrouped when merge operations are undone or redone.
        ''' </summary>
        Private _rowForTitles As Integer
        ''' <summary>
        ''' Row index of the master cell in formula columns; the formula there is copied down to the
        ''' last used row. Row scan for quantity rules also starts here.
        ''' </summary>
        Private _startingDataRow As Integer
        Private _quantitiesMustBeOneInBranches As Boolean
        ''' <summary>
        ''' Row whose formula is shown as the header comment of a formula column.
        ''' </summary>
        Private _firstRowWhichIsAMinute As Integer

        ''' <summary>
        ''' Column of the validated cell from the last "Entry" command, or 0; reset on every
        ''' Execute.
        ''' </summary>
        Public listSelectedIntheColumn As Integer = 0
        ''' <summary>
        ''' When True, paste special is handed to SpreadsheetGear's own PasteSpecial command instead
        ''' of the copyBuffer logic below.
        ''' </summary>
        Public forExcelPaste As Boolean = False
        ''' <summary>
        ''' Snapshot of a rectangle: undoBuffer holds each cell's formula by (row, column) offset,
        ''' and undoBufferFirstRow holds, per column, the formula at the starting data row so
        ''' formula columns can be rebuilt whole. Scroll values restore the viewport.
        ''' </summary>
        Public Structure UndoBuffer
            Public undoBuffer As String(,)
            Public undoBufferFirstRow As String()
            Public row, column, rowCount, columnCount, scrollRow, scrollColumn As Integer
            Public nameOfOperation As String
        End Structure

        ''' <summary>
        ''' The range object itself, not a copy of its contents, so a paste uses whatever the source
        ''' cells hold at paste time; it stays set for repeated pastes.
        ''' </summary>
        Public copyBuffer As IRange
        ''' <summary>
        ''' Stacks kept as arrays with the top at the last index; Nothing means empty.
        ''' AdaptBufferSize keeps each at no more than 10 entries.
        ''' </summary>
        Public undoBuffers As UndoBuffer() = Nothing, redoBuffers As UndoBuffer() = Nothing

        ''' <summary>
        ''' Records formulas rather than values, so restored cells get back their formulas and
        ''' constants alike. For B5:C6 the buffer is 2x2, and undoBufferFirstRow reads columns B and
        ''' C at the starting data row wherever the range itself lies.
        ''' </summary>
        Public Sub PushToUndoStack(rangeToSave As IRange, nameOfOperation As String)
            Dim entry As UndoBuffer

            entry = New UndoBuffer()
            ReDim entry.undoBuffer(rangeToSave.RowCount - 1, rangeToSave.ColumnCount - 1)
            For i = 0 To rangeToSave.RowCount - 1
                For j = 0 To rangeToSave.ColumnCount - 1
                    entry.undoBuffer(i, j) = rangeToSave.Cells(i, j).Formula
                Next
            Next
            entry.row = rangeToSave.Row
            entry.column = rangeToSave.Column
            entry.rowCount = rangeToSave.RowCount
            entry.columnCount = rangeToSave.ColumnCount
            entry.nameOfOperation = nameOfOperation
            entry.scrollColumn = _theView.ActiveWorksheetWindowInfo.ScrollColumn
            entry.scrollRow = _theView.ActiveWorksheetWindowInfo.ScrollRow
            ReDim entry.undoBufferFirstRow(rangeToSave.ColumnCount - 1)
            For i = 0 To rangeToSave.ColumnCount - 1
                entry.undoBufferFirstRow(i) = rangeToSave.Worksheet.Cells(_startingDataRow, rangeToSave.Column + i).Formula
            Next

            ' ReDim Preserve with the old length as upper bound adds exactly one slot, which
            ' receives the new top entry.
            If IsNothing(undoBuffers) Then
                ReDim undoBuffers(0)
            Else
                ReDim Preserve undoBuffers(undoBuffers.Length)
            End If
            undoBuffers(undoBuffers.Length - 1) = entry
            AdaptBufferSize()
        End Sub

        ''' <summary>
        ''' Same capture as PushToUndoStack but onto the redo stack; Undo calls it before
        ''' overwriting cells so Redo can put them back.
        ''' </summary>
        Public Sub PushToRedoStack(rangeToSave As IRange, nameOfOperation As String)
            Dim entry As UndoBuffer

            entry = New UndoBuffer()
            ReDim entry.undoBuffer(rangeToSave.RowCount - 1, rangeToSave.ColumnCount - 1)
            For i = 0 To rangeToSave.RowCount - 1
                For j = 0 To rangeToSave.ColumnCount - 1
                    entry.undoBuffer(i, j) = rangeToSave.Cells(i, j).Formula
                Next
            Next
            entry.row = rangeToSave.Row
            entry.column = rangeToSave.Column
            entry.rowCount = rangeToSave.RowCount
            entry.columnCount = rangeToSave.ColumnCount
            entry.nameOfOperation = nameOfOperation
            entry.scrollColumn = _theView.ActiveWorksheetWindowInfo.ScrollColumn
            entry.scrollRow = _theView.ActiveWorksheetWindowInfo.ScrollRow
            ReDim entry.undoBufferFirstRow(rangeToSave.ColumnCount - 1)
            For i = 0 To rangeToSave.ColumnCount - 1
                entry.undoBufferFirstRow(i) = rangeToSave.Worksheet.Cells(_startingDataRow, rangeToSave.Column + i).Formula
            Next

            If IsNothing(redoBuffers) Then
                ReDim redoBuffers(0)
            Else
                ReDim Preserve redoBuffers(redoBuffers.Length)
            End If
            redoBuffers(redoBuffers.Length - 1) = entry
            AdaptBufferSize()
        End Sub

        ''' <summary>
        ''' ByRef on these reference-type parameters only hands over the same objects; the fields
        ''' share them with the caller.
        ''' </summary>
        Friend Sub New(workbookSet As IWorkbookSet, ByRef theTimer As Timer, ByRef theSheet As IWorksheet, ByRef theView As WorkbookView, rowForTitles As Integer,
                       startingDataRow As Integer, quantitiesMustBeOneInBranches As Boolean, firstRowWhichIsAMinute As Integer)
            MyBase.New(workbookSet)
            _theTimer = theTimer
            _theSheet = theSheet
            _startingDataRow = startingDataRow
            _rowForTitles = rowForTitles
            _theView = theView
            _quantitiesMustBeOneInBranches = quantitiesMustBeOneInBranches
            _firstRowWhichIsAMinute = firstRowWhichIsAMinute
        End Sub

        ''' <summary>
        ''' Stores the source range for the next paste special and builds no command.
        ''' </summary>
        Public Overrides Function CreateCommandCopy(range As IRange) As Command
            copyBuffer = range
            Return Nothing
        End Function

        ''' <summary>
        ''' No command object is produced for a plain paste; only paste special is handled by this
        ''' class.
        ''' </summary>
        Public Overrides Function CreateCommandPaste(range As IRange) As Command
            Return Nothing
        End Function

        ''' <summary>
        ''' No command object is produced for clearing contents.
        ''' </summary>
        Public Overrides Function CreateCommandClearContents(range As IRange) As Command
            Return Nothing
        End Function

        ''' <summary>
        ''' When copyBuffer is Nothing nothing is changed. Otherwise the sheet is edited directly,
        ''' and Nothing is returned either way.
        ''' </summary>
        Public Overrides Function CreateCommandPasteSpecial(range As IRange, pasteType As PasteType, pasteOperation As PasteOperation, skipBlanks As Boolean, transpose As Boolean) As Command
            If forExcelPaste Then
                Return New SpreadsheetGear.Commands.CommandRange.PasteSpecial(range, pasteType, pasteOperation, skipBlanks, transpose)
            Else
                If Not IsNothing(copyBuffer) Then

                    Dim topOfFormulaWarningDisplayed As Boolean = False
                    Dim rowsCount As Integer = copyBuffer.RowCount
                    Dim columnsCount As Integer = copyBuffer.ColumnCount

                    ' Grows the target to at least the copied size, rows first then columns.
                    ' Example: target D10 with a 3x2 copy becomes D10:D12, then D10:E12; a larger
                    ' target keeps its size.
                    If range.RowCount < copyBuffer.RowCount Then range = _theSheet.Range(range.Row, range.Column, range.Row + copyBuffer.RowCount - 1, range.Column + range.ColumnCount - 1)
                    If range.ColumnCount < copyBuffer.ColumnCount Then range = _theSheet.Range(range.Row, range.Column, range.Row + range.RowCount - 1, range.Column + copyBuffer.ColumnCount - 1)
                    ' Snapshot is taken after the resize so undo covers every cell the paste may
                    ' write.
                    If pasteType = SpreadsheetGear.PasteType.Values Then
                        PushToUndoStack(range, CommonResources.PasteValues)
                    Else
                        PushToUndoStack(range, CommonResources.Paste)
                    End If
                    Try
                        ' Only Values is honoured as such; every other paste type pastes formulas.
                        If pasteType = SpreadsheetGear.PasteType.Values Then
                            copyBuffer.Copy(range, SpreadsheetGear.PasteType.Values, SpreadsheetGear.PasteOperation.None, False, False)
                        Else
                            copyBuffer.Copy(range, SpreadsheetGear.PasteType.Formulas, SpreadsheetGear.PasteOperation.None, False, False)
                        End If
                    Catch ex As Exception
                        ' A failed copy only shows a message; the column rebuild below still runs
                        ' on whatever was written.
                        MdlCommonQDV.MsgBox(CommonResources.CannotPasteToLockedCells + vbNewLine + vbNewLine + ex.Message, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))

                    End Try
                    ' Row 0 text decides the column kind: Formula columns are rebuilt from one
                    ' master cell, and Values columns are frozen to results.
                    For i As Integer = 0 To range.ColumnCount - 1
                        If range.Worksheet.Cells(0, range.Column + i).Text = CommonResources.Formula Then
                            ' The pasted top cell becomes the master at the starting data row,
                            ' which is then copied down to row UsedRange.RowCount - 1.
                            range.Cells(0, i).Copy(range.Worksheet.Cells(_startingDataRow, range.Column + i), SpreadsheetGear.PasteType.Formulas, SpreadsheetGear.PasteOperation.None, False, False)
                            range.Worksheet.Cells(_startingDataRow, range.Column + i).Copy(range.Worksheet.Range(_startingDataRow + 1, range.Column + i, range.Worksheet.UsedRange.RowCount - 1, range.Column + i), SpreadsheetGear.PasteType.Formulas, SpreadsheetGear.PasteOperation.None, False, False)
                            ' The second argument is the 1-based row number of the master. With
                            ' _startingDataRow = 4 it is 5, so =B5*C5 passes and =B4*2 or
                            ' =SUM(B4:B6) fails.
                            If Not Me.FormulaRefersToTheRow(range.Worksheet.Cells(_startingDataRow, range.Column + i).Formula, _startingDataRow + 1) Then
                                ' The warning is shown once per paste, even when several columns
                                ' fail; the flag is set right after.
                                If Not topOfFormulaWarningDisplayed Then MdlCommonQDV.MsgBox(String.Format(CommonResources.FormulaRefersToOtherRows, GetSpreadsheetLetters(range.Column + i), range.Worksheet.Cells(_startingDataRow, range.Column + i).Formula, vbNewLine), MsgBoxStyle.Exclamation, CommonResources.WrongFormulaForColumns, CType(0, MsgBoxResult))
                                topOfFormulaWarningDisplayed = True
                                ' The leading apostrophe stores the formula as plain text, so the
                                ' column is filled with the text and nothing is evaluated.
                                range.Worksheet.Cells(_startingDataRow, range.Column + i).Value = "'" + range.Worksheet.Cells(_startingDataRow, range.Column + i).Formula
                                range.Worksheet.Cells(_startingDataRow, range.Column + i).Copy(range.Worksheet.Range(_startingDataRow + 1, range.Column + i, range.Worksheet.UsedRange.RowCount - 1, range.Column + i), SpreadsheetGear.PasteType.Formulas, SpreadsheetGear.PasteOperation.None, False, False)
                            End If
                        ElseIf range.Worksheet.Cells(0, range.Column + i).Text = CommonResources.Values Then
                            ' Copying this column of the pasted range onto itself as values
                            ' replaces its formulas with their current results.
                            range.Worksheet.Range(range.Row, range.Column + i, range.Row + range.RowCount - 1, range.Column + i).Copy(range.Worksheet.Range(range.Row, range.Column + i, range.Row + range.RowCount - 1, range.Column + i), SpreadsheetGear.PasteType.Values, SpreadsheetGear.PasteOperation.None, False, False)
                        End If
                    Next
                    ' Re-applies the per-row quantity rules to the pasted columns, so pasted
                    ' values may be overwritten there.
                    SetValuesTo1InAllBranchesButOptions(range.Column, range.Column + range.ColumnCount - 1)
                    ' Header comments follow the new master formulas.
                    SetCommentsToColumns(range)
                End If
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Scans data rows with non-empty text in column 0 and, using columns 1 and 4, writes a
        ''' value into fromCol and copies it as a value across to toCol. If column 1 is 0 and the
        ''' flag is on, the value is 0 when column 4 is 1 and otherwise 1. Example: column 4 = 3
        ''' puts 1 in every column. In every other case only column 4 = 1 forces 0; other rows are
        ''' left as they are.
        ''' </summary>
        Public Sub SetValuesTo1InAllBranchesButOptions(fromCol As Integer, toCol As Integer)
            With _theSheet
                Dim sFirstRow As String
                Dim maxNbAuths As Integer

                ' UsedRange.RowCount - 1 is used as the last row index.
                For f = _startingDataRow To .UsedRange.RowCount - 1
                    sFirstRow = .Cells(f, 0).Text
                    If sFirstRow <> "" Then
                        If .Cells(f, 1).Value = 0 Then
                            maxNbAuths = .Cells(f, 4).Value
                            If _quantitiesMustBeOneInBranches Then
                                If maxNbAuths = 1 Then
                                    .Cells(f, fromCol).Value = 0
                                Else
                                    .Cells(f, fromCol).Value = 1
                                End If
                                If toCol > fromCol Then
                                    .Cells(f, fromCol).Copy(.Range(f, fromCol + 1, f, toCol), PasteType.Values, PasteOperation.None, False, False)
                                End If
                            Else
                                If maxNbAuths = 1 Then
                                    .Cells(f, fromCol).Value = 0
                                    If toCol > fromCol Then .Cells(f, fromCol).Copy(.Range(f, fromCol + 1, f, toCol), PasteType.Values, PasteOperation.None, False, False)
                                End If
                            End If
                        Else
                            If CInt(.Cells(f, 4).Value) = 1 Then
                                .Cells(f, fromCol).Value = 0
                                If toCol > fromCol Then .Cells(f, fromCol).Copy(.Range(f, fromCol + 1, f, toCol), PasteType.Values, PasteOperation.None, False, False)
                            End If
                        End If
                    End If
                Next
            End With
        End Sub

        ''' <summary>
        ''' Pops the top snapshot and first pushes the current contents of the same rectangle onto
        ''' the redo stack. It always returns False.
        ''' </summary>
        Public Overrides Function Undo() As Boolean
            If Not IsNothing(undoBuffers) Then
                If undoBuffers.Length > 0 Then
                    Dim entry As UndoBuffer

                    entry = undoBuffers(undoBuffers.Length - 1)
                    Dim undoRange = _theSheet.Range(entry.row, entry.column, entry.row + entry.rowCount - 1, entry.column + entry.columnCount - 1)
                    PushToRedoStack(undoRange, entry.nameOfOperation)
                    ' Undoing a merge unmerges the whole merge area from the top-left cell,
                    ' ungroups its columns after the first, and clears the vertical borders.
                    If entry.nameOfOperation = CommonResources.MergeHeadings Then
                        undoRange = undoRange.Cells(0, 0).EntireMergeArea
                        undoRange.UnMerge()
                        ' Taken relative to the range, so grouping starts from its second column
                        ' and the first stays visible.
                        undoRange.Range(_rowForTitles, 1, _rowForTitles, undoRange.ColumnCount - 1).EntireColumn.Ungroup()
                        undoRange.Borders(BordersIndex.EdgeLeft).LineStyle = LineStyle.None
                        undoRange.Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.None
                        undoRange.Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None
                    ElseIf entry.nameOfOperation = CommonResources.UnmergeHeadings Then
                        undoRange.Merge()
                        undoRange.Range(_rowForTitles, 1, _rowForTitles, undoRange.ColumnCount - 1).EntireColumn.Group()
                    End If

                    ' Formula columns are skipped here because they are rebuilt as a whole column
                    ' from undoBufferFirstRow below, not cell by cell.
                    For i = 0 To entry.rowCount - 1
                        For j = 0 To entry.columnCount - 1
                            If _theSheet.Cells(0, entry.column + j).Text <> CommonResources.Formula Then
                                undoRange.Cells(i, j).Formula = entry.undoBuffer(i, j)
                            End If
                        Next
                    Next
                    ' Restores the saved master formula and copies it down to the last used row,
                    ' which also undoes any text form written during paste.
                    For j = 0 To entry.columnCount - 1
                        If _theSheet.Cells(0, entry.column + j).Text = CommonResources.Formula Then
                            _theSheet.Cells(_startingDataRow, undoRange.Column + j).Formula = entry.undoBufferFirstRow(j)
                            undoRange.Worksheet.Cells(_startingDataRow, undoRange.Column + j).Copy(undoRange.Worksheet.Range(_startingDataRow + 1, undoRange.Column + j, undoRange.Worksheet.UsedRange.RowCount - 1, undoRange.Column + j), PasteType.Formulas, PasteOperation.None, False, False)
                        End If
                    Next
                    _theView.ActiveWorksheetWindowInfo.ScrollColumn = entry.scrollColumn
                    _theView.ActiveWorksheetWindowInfo.ScrollRow = entry.scrollRow
                    _theView.RangeSelection = undoRange

                    ' An emptied stack is set back to Nothing, which is what the IsNothing checks
                    ' elsewhere treat as empty.
                    If undoBuffers.Length = 1 Then
                        undoBuffers = Nothing
                    Else
                        ReDim Preserve undoBuffers(undoBuffers.Length - 2)
                    End If
                    SetCommentsToColumns(undoRange)
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Mirror of Undo: pushes the current rectangle onto the undo stack, which AdaptBufferSize
        ''' may trim. It then redoes merge or unmerge, restores cells the same way and pops the redo
        ''' top. It always returns False.
        ''' </summary>
        Public Overrides Function Redo() As Boolean
            If Not IsNothing(redoBuffers) Then
                If redoBuffers.Length > 0 Then
                    Dim entry As UndoBuffer

                    entry = redoBuffers(redoBuffers.Length - 1)
                    Dim undoRange = _theSheet.Range(entry.row, entry.column, entry.row + entry.rowCount - 1, entry.column + entry.columnCount - 1)
                    PushToUndoStack(undoRange, entry.nameOfOperation)
                    If entry.nameOfOperation = CommonResources.MergeHeadings Then
                        undoRange.Merge()
                        undoRange.Range(_rowForTitles, 1, _rowForTitles, undoRange.ColumnCount - 1).EntireColumn.Group()
                    ElseIf entry.nameOfOperation = CommonResources.UnmergeHeadings Then
                        undoRange = undoRange.Cells(0, 0).EntireMergeArea
                        undoRange.UnMerge()
                        undoRange.Range(_rowForTitles, 1, _rowForTitles, undoRange.ColumnCount - 1).EntireColumn.Ungroup()
                        undoRange.Borders(BordersIndex.EdgeLeft).LineStyle = LineStyle.None
                        undoRange.Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.None
                        undoRange.Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None
                    End If
                    For i = 0 To entry.rowCount - 1
                        For j = 0 To entry.columnCount - 1
                            If _theSheet.Cells(0, entry.column + j).Text <> CommonResources.Formula Then
                                undoRange.Cells(i, j).Formula = entry.undoBuffer(i, j)
                            End If
                        Next
                    Next
                    For j = 0 To entry.columnCount - 1
                        If _theSheet.Cells(0, entry.column + j).Text = CommonResources.Formula Then
                            _theSheet.Cells(_startingDataRow, undoRange.Column + j).Formula = entry.undoBufferFirstRow(j)
                            undoRange.Worksheet.Cells(_startingDataRow, undoRange.Column + j).Copy(undoRange.Worksheet.Range(_startingDataRow + 1, undoRange.Column + j, undoRange.Worksheet.UsedRange.RowCount - 1, undoRange.Column + j), PasteType.Formulas, PasteOperation.None, False, False)
                        End If
                    Next
                    _theView.ActiveWorksheetWindowInfo.ScrollColumn = entry.scrollColumn
                    _theView.ActiveWorksheetWindowInfo.ScrollRow = entry.scrollRow
                    _theView.RangeSelection = undoRange

                    If redoBuffers.Length = 1 Then
                        redoBuffers = Nothing
                    Else
                        ReDim Preserve redoBuffers(redoBuffers.Length - 2)
                    End If
                    SetCommentsToColumns(undoRange)
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Name of the operation Undo would reverse, or an empty string when there is none.
        ''' </summary>
        Public Function getLastUndoText() As String
            If IsNothing(undoBuffers) Then
                Return ""
            ElseIf undoBuffers.Length > 0 Then
                Return undoBuffers(undoBuffers.Length - 1).nameOfOperation
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Name of the operation Redo would reapply, or an empty string when there is none.
        ''' </summary>
        Public Function getLastRedoText() As String
            If IsNothing(redoBuffers) Then
                Return ""
            ElseIf redoBuffers.Length > 0 Then
                Return redoBuffers(redoBuffers.Length - 1).nameOfOperation
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Drops the oldest entry (index 0) by shifting left and shrinking by one once a stack
        ''' exceeds 10. Pushes add one entry at a time, so an 11th entry brings it back to 10.
        ''' </summary>
        Private Sub AdaptBufferSize()
            If Not IsNothing(undoBuffers) Then
                If undoBuffers.Length > 10 Then
                    For i = 0 To undoBuffers.Length - 2
                        undoBuffers(i) = undoBuffers(i + 1)
                    Next
                    ReDim Preserve undoBuffers(undoBuffers.Length - 2)
                End If
            End If
            If Not IsNothing(redoBuffers) Then
                If redoBuffers.Length > 10 Then
                    For i = 0 To redoBuffers.Length - 2
                        redoBuffers(i) = redoBuffers(i + 1)
                    Next
                    ReDim Preserve redoBuffers(redoBuffers.Length - 2)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Tokenises the formula: letters, digits and $ build a token, and each operator, space or
        ''' separator ends it. A token with $ means False. So does a token that IsAValidReference
        ''' accepts but whose row differs from row. Example with row 5: "=B5*C5" gives tokens B5 and
        ''' C5, so True; "=$B5" gives False.
        ''' </summary>
        Public Function FormulaRefersToTheRow(formula As String, row As Integer) As Boolean
            Dim refersToTheRow, isRowReference As Boolean
            Dim currentChar, upperCurrentChar, previousChar As String

            refersToTheRow = False
            isRowReference = False
            previousChar = ""
            For i = 0 To formula.Length - 1
                currentChar = formula.Substring(i, 1)
                upperCurrentChar = currentChar.ToUpper()
                ' A double quote flips the flag and drops the token, so tokens ending inside a
                ' quoted string are not checked.
                If upperCurrentChar = ControlChars.Quote Then
                    isRowReference = Not (isRowReference)
                    previousChar = ""
                ElseIf upperCurrentChar = "+" OrElse upperCurrentChar = "-" OrElse upperCurrentChar = "*" OrElse upperCurrentChar = "/" OrElse upperCurrentChar = "(" OrElse upperCurrentChar = ")" OrElse upperCurrentChar = "^" OrElse upperCurrentChar = "=" OrElse upperCurrentChar = " " OrElse upperCurrentChar = "," OrElse upperCurrentChar = ";" OrElse upperCurrentChar = "&" OrElse upperCurrentChar = "|" OrElse upperCurrentChar = "\" OrElse upperCurrentChar = ":" Then
                    If Not isRowReference Then
                        If previousChar.Contains("$") Then
                            Return False
                        ElseIf previousChar.Trim() <> "" AndAlso IsAValidReference(previousChar.Trim()) AndAlso GetRowFromReference(previousChar) <> row Then
                            Return False
                        End If
                    End If
                    previousChar = ""
                ElseIf (upperCurrentChar >= "A" AndAlso upperCurrentChar <= "Z") OrElse (upperCurrentChar >= "0" AndAlso upperCurrentChar <= "9") OrElse upperCurrentChar = "$" Then
                    previousChar = previousChar + currentChar
                End If
            Next
            ' The last token has no operator after it and is checked here, whatever the quote flag
            ' says.
            If previousChar.Contains("$") Then
                Return False
            ElseIf previousChar.Trim() <> "" AndAlso IsAValidReference(previousChar.Trim()) AndAlso GetRowFromReference(previousChar) <> row Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Accepts one to three uppercase letters followed by at least one digit, with an optional
        ''' $ before the letters and another before the digits. "AB12", "$A$1" and "A$1" pass;
        ''' "ABCD1", "A", "1A", "A1B" and lowercase letters fail.
        ''' </summary>
        Public Function IsAValidReference(reference As String) As Boolean
            Dim letters, numbers As Integer
            Dim currentChar As String, alreadyRow, alreadyColumn As Boolean

            reference = reference.Trim()
            letters = 0
            numbers = 0
            alreadyRow = False
            alreadyColumn = False
            For i = 0 To reference.Length - 1
                currentChar = reference.Substring(i, 1)
                If currentChar >= "0" AndAlso currentChar <= "9" Then
                    If letters = 0 Then
                        Return False
                    Else
                        numbers += 1
                    End If
                ElseIf currentChar >= "A" AndAlso currentChar <= "Z" Then
                    If alreadyColumn Then
                        Return False
                    ElseIf numbers > 0 Then
                        Return False
                    Else
                        letters += 1
                    End If
                ElseIf currentChar = "$" Then
                    ' A first $ before any letters marks the column part and a second after the
                    ' letters marks the row part; any other $ rejects the token.
                    If letters = 0 And numbers = 0 AndAlso Not (alreadyRow) Then
                        alreadyRow = True
                        Continue For
                    ElseIf letters > 0 And numbers = 0 AndAlso Not (alreadyColumn) Then
                        alreadyColumn = True
                        Continue For
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Next
            If letters > 0 And letters < 4 And numbers > 0 Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns the number from the first digit to the end, or 0 when the text is empty or that
        ''' tail is not a number. Examples: "$B$12" gives 12, and "AB", with no digit, gives 0
        ''' because CInt("") throws.
        ''' </summary>
        Public Function GetRowFromReference(reference As String) As Integer
            Dim tunedReference, rowValue As String

            tunedReference = reference.Trim().ToUpper()
            rowValue = ""
            If tunedReference = "" Then
                Return 0
            Else
                For i = 0 To tunedReference.Length - 1
                    Dim currentChar As String
                    currentChar = tunedReference.Substring(i, 1)
                    ' Since $ and letters are never digits, this test reduces to "the character is
                    ' a digit".
                    If (currentChar < "A" OrElse currentChar > "Z") AndAlso (currentChar <> "$" AndAlso currentChar >= "0" AndAlso currentChar <= "9") Then
                        rowValue = tunedReference.Substring(i)
                        Exit For
                    End If
                Next
                Try
                    Return CInt(rowValue)
                Catch ex As Exception
                    Return 0
                End Try
            End If
        End Function

        Public Sub clearBuffers()
            undoBuffers = Nothing
            redoBuffers = Nothing
        End Sub

        ''' <summary>
        ''' myCommand is typed Object, so DisplayText and Range are late-bound. Both stacks are
        ''' emptied only for a validated entry. Every command is still passed to the base Execute.
        ''' </summary>
        Public Overrides Function Execute(command As Command) As Boolean
            Dim myCommand As Object

            listSelectedIntheColumn = 0
            myCommand = TryCast(command, CommandRange)
            If Not myCommand Is Nothing Then
                If myCommand.DisplayText = "Entry" Then
                    If CType(myCommand.Range, IRange).HasValidation Then
                        clearBuffers()
                        listSelectedIntheColumn = CType(myCommand.Range, IRange).Column
                        _theTimer.Enabled = True
                    End If
                End If
            End If
            Return MyBase.Execute(command)
        End Function

        ''' <summary>
        ''' Turns a zero-based column index into letters in bijective base 26. Example: 27 gives
        ''' dividend 28; 27 Mod 26 = 1 gives "B", then (28 - 1) / 26 = 1 gives "A", so "AB". 25
        ''' gives "Z", and a negative index gives an empty string.
        ''' </summary>
        Public Function GetSpreadsheetLetters(ByVal iCol As Integer) As String
            Dim dividend As Integer = iCol + 1
            Dim columnName As String = String.Empty
            Dim modulo As Integer

            While dividend > 0
                modulo = (dividend - 1) Mod 26
                columnName = Convert.ToChar(65 + modulo).ToString() & columnName
                dividend = CInt(Fix((dividend - modulo) / 26))
            End While
            Return columnName
        End Function

        ''' <summary>
        ''' Formula columns get their header comment from the formula at _firstRowWhichIsAMinute, or
        ''' "ERROR!" when the master cell's text starts with "[ERROR]". Other columns lose their
        ''' comment.
        ''' </summary>
        Public Sub SetCommentsToColumns(range As IRange)
            For i = 0 To range.ColumnCount - 1
                If _theSheet.Cells(0, range.Column + i).Text = CommonResources.Formula Then
                    If _theSheet.Cells(_startingDataRow, range.Column + i).Text.StartsWith("[ERROR]") Then
                        SetFormulaCommentToHeader("ERROR!", range.Column + i)
                    Else
                        SetFormulaCommentToHeader(_theSheet.Cells(_firstRowWhichIsAMinute, range.Column + i).Formula, range.Column + i)
                    End If
                Else
                    ClearCommentToHeader(range.Column + i)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Row 2 holds the header comment; any old comment is removed first so only one remains.
        ''' </summary>
        Private Sub SetFormulaCommentToHeader(formula As String, column As Integer)
            Dim cell As IRange

            cell = _theSheet.Cells(2, column)
            cell.ClearComments()
            cell.AddComment(formula)
        End Sub

        Private Sub ClearCommentToHeader(column As Integer)
            Dim cell As IRange

            cell = _theSheet.Cells(2, column)
            cell.ClearComments()
        End Sub

    End Class

End Namespace
