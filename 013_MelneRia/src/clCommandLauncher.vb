' Wraps spreadsheet edits in command objects and runs them through one of two command managers
' built for the current workbook set. Setting Workbookset creates both managers and registers the
' undo manager with clundo. ExecuteExcelCommand sends each command through clundo when it exists,
' and otherwise straight to the active manager. Most public methods build one command from their
' arguments and return the Boolean from that routing. The two column-move methods instead run an
' insert, cut, paste, delete sequence on the active manager, unmerging merged cells first and
' re-merging them afterwards with adjusted coordinates.
Imports SpreadsheetGear
Imports SpreadsheetGear.Commands

Public Class clCommandLauncher
    ''' <summary>
    ''' May be Nothing. Every use checks it first, and when it is Nothing commands go to
    ''' CommandManagerActive alone.
    ''' </summary>
    Public ReadOnly clundo As clUndoBase2


    Sub New(ByVal clundo As clUndoBase2)
        Me.clundo = clundo
        
    End Sub
    ''' <summary>
    ''' Registered with clundo and capped at 50 undo steps. Commands go here only when clundo is
    ''' present.
    ''' </summary>
    Private CommandManagerUndo As MyCommandmanager
    ''' <summary>
    ''' Never registered with clundo. It runs commands when clundo is Nothing, runs each step of the
    ''' column moves, and is handed to the paste commands.
    ''' </summary>
    Private CommandManagerActive As MyCommandmanager

    Private _Workbookset As IWorkbookSet
    ''' <summary>
    ''' Each assignment rebuilds both managers for the new set. Assigning Nothing clears them, so
    ''' routed calls then return False.
    ''' </summary>
    Public Property Workbookset As IWorkbookSet
        Get
            Return _Workbookset
        End Get
        Set(value As IWorkbookSet)
            _Workbookset = value
            If value Is Nothing Then
                ' The old undo manager is unregistered before the field is cleared, while its
                ' reference is still available.
                If Not clundo Is Nothing Then clundo.RemoveCommandManager(CommandManagerUndo)
                CommandManagerUndo = Nothing
                CommandManagerActive = Nothing
            Else
                ' A previous undo manager is removed from clundo before its replacement is created
                ' and added. On the first assignment the field is still Nothing, so nothing is
                ' removed.
                If Not clundo Is Nothing AndAlso CommandManagerUndo IsNot Nothing Then clundo.RemoveCommandManager(CommandManagerUndo)
                CommandManagerUndo = New MyCommandmanager(value)
                ' Only the undo manager gets a limit; the active manager keeps whatever default
                ' MyCommandmanager has.
                CommandManagerUndo.UndoLimit = 50

                CommandManagerActive = New MyCommandmanager(value)
                If Not clundo Is Nothing Then clundo.AddCommandManager(CommandManagerUndo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Chooses the path by clundo alone, not by which manager exists. With clundo present the
    ''' active manager is never used here. Returns False when the chosen manager is Nothing, i.e.
    ''' before Workbookset is set or after it is set to Nothing.
    ''' </summary>
    Protected Function ExecuteExcelCommand(ByVal cmd As CommandRange) As Boolean
        If clundo Is Nothing Then
            If CommandManagerActive IsNot Nothing Then
                Return CommandManagerActive.Execute(cmd)
            End If
        Else
            If CommandManagerUndo IsNot Nothing Then
                Return clundo.ExecuteExcelCommand(CommandManagerUndo, cmd)
            End If
        End If
        Return False
    End Function

    Public Function ExcelEditCell(ByVal selection As IRange, ByVal text As String,
                                  Optional ByRef HasValidationProblem As Boolean = False) As Boolean
        ' The flag is read from the command after execution. It is copied back even when execution
        ' returned False or never ran. Callers may omit the argument.
        Dim cmd As New MyEditCommand(selection, text)
        ExcelEditCell = ExecuteExcelCommand(cmd)
        HasValidationProblem = cmd.HasValidationProblem
    End Function

    Public Function ExcelFont(ByVal selection As IRange, ByVal tag As String,
                              ByVal checked As Boolean) As Boolean
        Dim cmd As New MyFontCommand(selection, tag, checked)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelHorAlign(ByVal selection As IRange, ByVal Horalign As HAlign) As Boolean
        Dim cmd As New MyHorAlignCommand(selection, Horalign)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelFontName(ByVal selection As IRange, ByVal FontName As String) As Boolean
        Dim cmd As New MyFontNameCommand(selection, FontName)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelFontSize(ByVal selection As IRange, ByVal FontSize As Double) As Boolean
        Dim cmd As New MyFontSizeCommand(selection, FontSize)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelForecolor(ByVal selection As IRange, ByVal Color As SpreadsheetGear.Drawing.Color) As Boolean
        Dim cmd As New MyForecolorCommand(selection, Color)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelBackcolor(ByVal selection As IRange, ByVal Color As SpreadsheetGear.Drawing.Color) As Boolean
        Dim cmd As New MyBackcolorCommand(selection, Color)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelDefaultWidth(ByVal selection As IRange, ByVal Width As Double) As Boolean
        Dim cmd As New MyDefaultWidthCommand(selection, Width)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelHideSheet(ByVal selection As IRange, ByVal hide As Boolean) As Boolean
        Dim cmd As New MyHideSheetCommand(selection, hide)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelRenameSheet(ByVal selection As IRange, ByVal newName As String) As Boolean
        Dim cmd As New MyRenameSheetCommand(selection, newName)
        Return ExecuteExcelCommand(cmd)
    End Function
    ''' <summary>
    ''' Same command type as ExcelInsertCells but built without a direction, for inserting the given
    ''' range as is.
    ''' </summary>
    Public Function ExcelInsert(ByVal range As IRange) As Boolean
        Dim cmd As New MyInsertCommand(range)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelInsertMergedCells(ByVal range As IRange) As Boolean
        Dim cmd As New MyInsertCommandMergedCells(range)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelInsertCells(ByVal range As IRange, ByVal down As Boolean) As Boolean
        Dim cmd As New MyInsertCommand(range, down)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelDelete(ByVal range As IRange) As Boolean
        Dim cmd As New MyDeleteCommand(range)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelDeleteMergedCells(ByVal range As IRange) As Boolean
        Dim cmd As New MyDeleteCommandMergedCells(range)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelDeleteCells(ByVal range As IRange, ByVal up As Boolean) As Boolean
        Dim cmd As New MyDeleteCommand(range, up)
        Return ExecuteExcelCommand(cmd)
    End Function

    ''' <summary>
    ''' Moves NrColumns columns from originalColumn to the right, e.g. Column=5, NrColumns=2,
    ''' originalColumn=1. Two blank columns are inserted at 5–6, columns 1–2 are cut and pasted
    ''' there, then columns 1–2 are deleted, leaving the moved data at 3–4. Needs Workbookset set
    ''' first, because CommandManagerActive is called directly.
    ''' </summary>
    Public Function ExcelMoveColumnRight(ByVal wsheet As IWorksheet, ByVal Column As Integer,
                                        ByVal NrColumns As Integer, ByVal range As IRange,
                                        ByVal originalColumn As Integer) As Boolean

        Dim MergedRangeCoordinates As New InsertAndDelete.MergedRangeCoordinates
        ' Merged areas touching the insert target are recorded and unmerged before the insert, so
        ' the insert doesn't fail on or split a merge. They are restored at the end.
        MergedRangeCoordinates = InsertAndDelete.GetMergedCellsInfoAndUnmerge(range.Worksheet,
                                     wsheet.Range(0, Column, 0, Column + NrColumns - 1).EntireColumn,
                                                  InsertAndDelete.ColsRowsCells.InsertColumns, False)

        Dim cmd As New MyInsertCommand(wsheet.Range(0, Column, 0, Column + NrColumns - 1).EntireColumn)
        ' A False result stops the sequence at that step. Steps already run are not reversed here.
        If CommandManagerActive.Execute(cmd) = False Then Return False

        Dim MergedRangeCoordinatesCutRange As New InsertAndDelete.MergedRangeCoordinates
        ' Merges inside the columns being moved are recorded separately, so they can be re-created
        ' at the moved position.
        MergedRangeCoordinatesCutRange = InsertAndDelete.GetMergedCellsInfoAndUnmerge(range.Worksheet,
            range.EntireColumn, InsertAndDelete.ColsRowsCells.InsertColumns, True)

        Dim cmdc As New MyCutCommand(range)
        If CommandManagerActive.Execute(cmdc) = False Then Return False

        Dim cmdp As New MyPasteCommand(wsheet.Range(0, Column, 0, Column + NrColumns - 1).EntireColumn)
        If CommandManagerActive.Execute(cmdp) = False Then Return False

        ' Deleting the source columns after the paste shifts everything right of them back by
        ' NrColumns. That is why the restore offsets below subtract the moved width.
        Dim cmddel As New MyDeleteCommand(wsheet.Range(0, originalColumn, 0, originalColumn + NrColumns - 1).EntireColumn)
        If CommandManagerActive.Execute(cmddel) = False Then Return False

        ' The offset is minus the moved range's column count, to follow the delete of the source
        ' columns.
        InsertAndDelete.RestoreMergedCells(wsheet, MergedRangeCoordinatesCutRange, -range.ColumnCount)
        For r As Integer = 0 To MergedRangeCoordinates.TableOfRanges.Count - 1
            Dim mergeCellsInfo As InsertAndDelete.MergeCellsInfo = MergedRangeCoordinates.TableOfRanges(r)
            ' Merges recorded at the target that start right of the source columns are shifted
            ' left and widened by NrColumns. E.g. a merge at column 6 spanning 1 column becomes
            ' column 4 spanning 3.
            If mergeCellsInfo.Column > originalColumn Then
                mergeCellsInfo.Column -= NrColumns
                mergeCellsInfo.ColumnCount += NrColumns
                MergedRangeCoordinates.TableOfRanges(r) = mergeCellsInfo
            End If
        Next
        InsertAndDelete.RestoreMergedCells(wsheet, MergedRangeCoordinates, 0)

        Return True


    End Function
    ''' <summary>
    ''' Moves NrColumns columns from originalColumn leftward to Column, e.g. Column=1, NrColumns=2,
    ''' originalColumn=4. Inserting at 1–2 pushes the source to 6–7, which are cut, pasted into 1–2,
    ''' and then deleted. Like the right move, it calls CommandManagerActive directly and stops at
    ''' the first False.
    ''' </summary>
    Public Function ExcelMoveColumnLeft(ByVal wsheet As IWorksheet, ByVal Column As Integer,
                              ByVal NrColumns As Integer, ByVal range As IRange,
                              ByVal originalColumn As Integer) As Boolean

        Dim MergedRangeCoordinates As New InsertAndDelete.MergedRangeCoordinates
        MergedRangeCoordinates = InsertAndDelete.GetMergedCellsInfoAndUnmerge(range.Worksheet,
                                     wsheet.Range(0, Column, 0, Column + NrColumns - 1).EntireColumn,
                                                  InsertAndDelete.ColsRowsCells.InsertColumns, False)

        Dim cmd As New MyInsertCommand(wsheet.Range(0, Column, 0, Column + NrColumns - 1).EntireColumn)
        If CommandManagerActive.Execute(cmd) = False Then Return False

        Dim MergedRangeCoordinatesCutRange As New InsertAndDelete.MergedRangeCoordinates
        ' The source is addressed at originalColumn+NrColumns because the insert at Column, left
        ' of it, has already shifted it right by NrColumns. With the example numbers that is
        ' columns 6–7.
        MergedRangeCoordinatesCutRange = InsertAndDelete.GetMergedCellsInfoAndUnmerge(range.Worksheet,
                    wsheet.Range(0, originalColumn + NrColumns, 0, originalColumn + 2 * NrColumns - 1).EntireColumn,
                                                  InsertAndDelete.ColsRowsCells.InsertColumns, True)
        Dim cmdc As New MyCutCommand(wsheet.Range(0, originalColumn + NrColumns, 0, originalColumn + 2 * NrColumns - 1).EntireColumn)
        If CommandManagerActive.Execute(cmdc) = False Then Return False

        Dim cmdp As New MyPasteCommand(wsheet.Range(0, Column, 0, Column + NrColumns - 1).EntireColumn)
        If CommandManagerActive.Execute(cmdp) = False Then Return False

        Dim rg As IRange = wsheet.Range(0, Column, 0, Column + NrColumns - 1).EntireColumn
        ' Removes the now-empty shifted source columns (6–7 in the example), so everything right
        ' of them moves back left by NrColumns.
        Dim cmddel As New MyDeleteCommand(wsheet.Range(0, originalColumn + NrColumns, 0, originalColumn + 2 * NrColumns - 1).EntireColumn)
        If CommandManagerActive.Execute(cmddel) = False Then Return False

        ' The offset is minus the moved range's column count, to follow the delete of the shifted
        ' source columns.
        InsertAndDelete.RestoreMergedCells(wsheet, MergedRangeCoordinatesCutRange, -range.ColumnCount)
        For r As Integer = 0 To MergedRangeCoordinates.TableOfRanges.Count - 1
            Dim mergeCellsInfo As InsertAndDelete.MergeCellsInfo = MergedRangeCoordinates.TableOfRanges(r)
            ' Only merges ending before originalColumn are widened. E.g. a merge at column 0
            ' spanning 2 (ending at 1, before 4) becomes 4 wide. Their start column is kept
            ' because the changes happen to their right.
            If originalColumn > mergeCellsInfo.Column + mergeCellsInfo.ColumnCount - 1 Then
                mergeCellsInfo.ColumnCount += NrColumns
                MergedRangeCoordinates.TableOfRanges(r) = mergeCellsInfo
            End If
        Next
        InsertAndDelete.RestoreMergedCells(wsheet, MergedRangeCoordinates, 0)

        Return True

    End Function
    Public Function ExcelBorders(ByVal range As IRange, ByVal Border As String) As Boolean
        Dim cmd As New MyBorderCommand(range, Border)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelCut(ByVal range As IRange) As Boolean

        Dim cmd As New MyCutCommand(range)
        Return ExecuteExcelCommand(cmd)

    End Function
    Public Function ExcelCopy(ByVal range As IRange) As Boolean
        Dim cmd As New MyCopyCommand(range)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelPaste(ByVal range As IRange) As Boolean
        ' The paste command receives the active manager even when it is itself executed through
        ' clundo and the undo manager.
        Dim cmd As New MyPasteCommand2(range, CommandManagerActive)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelPasteSpecial(ByVal range As IRange, ByVal pasteType As PasteType,
                                      Optional ByVal pasteOperation As PasteOperation = PasteOperation.None,
                                      Optional ByVal skipBlanks As Boolean = False, Optional ByVal transpose As Boolean = False) As Boolean

        ' Like ExcelPaste, the command is given CommandManagerActive along with the paste options.
        Dim cmd As New MyPasteSpecialCommand2(range, pasteType, pasteOperation,
                                    skipBlanks, transpose, CommandManagerActive)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelClear(ByVal range As IRange) As Boolean
        Dim cmd As New MyClearCommand(range)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelClearContents(ByVal range As IRange) As Boolean
        Dim cmd As New MyClearContentsCommand(range)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelClearFormats(ByVal range As IRange) As Boolean
        Dim cmd As New MyClearFormatsCommand(range)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelMergeAndCenter(ByVal range As IRange) As Boolean
        Dim cmd As New MyMergeAndCenterCommand(range)
        Return ExecuteExcelCommand(cmd)

    End Function
    Public Function ExcelCenterAcross(ByVal range As IRange) As Boolean
        Dim cmd As New MyCenterAcrossCommand(range)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelMerge(ByVal range As IRange) As Boolean
        Dim cmd As New MyMergeCommand(range)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelUnMerge(ByVal range As IRange) As Boolean
        Dim cmd As New MyUnMergeCommand(range)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelRowHeight(ByVal range As IRange, ByVal height As Double) As Boolean
        Dim cmd As New MyRowHeightCommand(range, height)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelAutoFitRowHeight(ByVal range As IRange) As Boolean
        Dim cmd As New MyAutofitRowHeightCommand(range)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelColumnWidth(ByVal range As IRange, ByVal width As Double) As Boolean

        Dim cmd As MyColumnWidthCommand
        Dim rg As IRange = range
        ' Hidden columns are subtracted, so the width only changes visible columns. E.g. B:D with
        ' C hidden becomes B and D. The loop enumerates the original range's columns, so
        ' reassigning rg inside it doesn't change the iteration.
        For Each col As IRange In rg.Columns
            If col.Hidden Then
                rg = rg.Subtract(col)
                ' A Nothing result means no visible column remains. The method then returns False
                ' without running any command.
                If rg Is Nothing Then Return False
            End If
        Next
        cmd = New MyColumnWidthCommand(rg, width)
        Return ExecuteExcelCommand(cmd)
    End Function

    Public Function ExcelAutoFitColumnWidth(ByVal range As IRange) As Boolean
        Dim cmd As MyAutofitColumnWidthCommand

        Dim rg As IRange = range
        ' Same hidden-column filtering as ExcelColumnWidth, so autofit only measures and sets
        ' visible columns. It returns False when every column is hidden.
        For Each col As IRange In rg.Columns
            If col.Hidden Then
                rg = rg.Subtract(col)
                If rg Is Nothing Then Return False
            End If
        Next
        cmd = New MyAutofitColumnWidthCommand(rg)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelHideRows(ByVal range As IRange, ByVal hide As Boolean) As Boolean
        Dim cmd As New MyHideRowsCommand(range, hide)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelHideColumns(ByVal range As IRange, ByVal hide As Boolean) As Boolean
        Dim cmd As New MyHideColumnsCommand(range, hide)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelLockCells(ByVal range As IRange, ByVal lock As Boolean) As Boolean
        Dim cmd As New MyLockCellsCommand(range, lock)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelSetVisibleArea(ByVal range As IRange) As Boolean
        Dim cmd As New MyVisibleAreaCommand(range)
        Return ExecuteExcelCommand(cmd)
    End Function
    Public Function ExcelRemoveVisibleArea(ByVal range As IRange) As Boolean
        Dim cmd As New MyRemoveVisibleAreaCommand(range)
        Return ExecuteExcelCommand(cmd)
    End Function
    ''' <summary>
    ''' All formatting choices travel in one FormatCellsData object, so the whole format change runs
    ''' as a single command.
    ''' </summary>
    Public Function ExcelFormatCells(ByVal range As IRange, ByVal FormatCellsData As FormatCellsData) As Boolean
        Dim cmd As New MyFormatcells(range, FormatCellsData)
        Return ExecuteExcelCommand(cmd)
    End Function


End Class
