' Defines undoable worksheet commands built on SpreadsheetGear ranges, in two families. One family
' derives from MyCommandRange, overrides Execute and sometimes Undo and UndoSupport, and changes
' row and column sizes, visibility, locking, sheet properties or a sheet-level name. The other
' wraps SpreadsheetGear's built-in insert, delete, clipboard and clear commands, implements
' I_MyCommandRange, and stamps each instance with a GUID that is returned as both CommandID and
' DisplayText. The MergedCells variants unmerge merged areas before running the base command,
' restore them afterwards with a row or column offset, and drop undo support when any merge was
' found. MyPasteSpecialCommand2 keeps before and after snapshots in scratch workbooks and replays
' them for undo and redo.
Imports SpreadsheetGear
Imports SpreadsheetGear.Commands
Imports System.Windows.Forms
Imports LorsaTro.Common

''' <summary>
''' Sets one fixed height on every row the given range touches; the constructor widens the range to
''' EntireRow, so a selection of B3:D5 affects all of rows 3 to 5.
''' </summary>
Public Class MyRowHeightCommand
    Inherits MyCommandRange

    ''' <summary>
    ''' Captured once at construction and reapplied unchanged on every Execute, so redo sets exactly
    ''' the same height.
    ''' </summary>
    Private height As Double

    Public Sub New(ByVal range As IRange, ByVal height As Double)
        MyBase.New(range.EntireRow)
        Me.height = height
    End Sub

    Public Overrides ReadOnly Property UndoText() As String
        Get
            Return My.Resources.Formatting_RowHeight
        End Get
    End Property

    ''' <summary>
    ''' Pairs the command with the RowHeight undo flag, matching the kind of change Execute makes.
    ''' </summary>
    Protected Overrides ReadOnly Property UndoFlags() As SpreadsheetGear.Commands.CommandRangeUndoFlags
        Get
            Return CommandRangeUndoFlags.RowHeight
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        ' One assignment sets the height of all rows in rng at once; Execute returns True whatever
        ' the value.
        rng.RowHeight = height
        Return True
    End Function
End Class

''' <summary>
''' Column counterpart of MyRowHeightCommand: the range is widened to EntireColumn and a stored
''' width is applied to all of those columns.
''' </summary>
Public Class MyColumnWidthCommand
    Inherits MyCommandRange

    Private width As Double

    Public Sub New(ByVal range As IRange, ByVal width As Double)
        MyBase.New(range.EntireColumn)
        Me.width = width
    End Sub

    Public Overrides ReadOnly Property UndoText() As String
        Get
            Return My.Resources.Formatting_ColumnWidth
        End Get
    End Property

    Protected Overrides ReadOnly Property UndoFlags() As SpreadsheetGear.Commands.CommandRangeUndoFlags
        Get
            Return CommandRangeUndoFlags.ColumnWidth
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        rng.ColumnWidth = width
        Return True
    End Function
End Class

''' <summary>
''' No size is stored: AutoFit on the widened entire columns computes widths from the cell contents
''' at the moment Execute runs, not when the command is constructed.
''' </summary>
Public Class MyAutofitColumnWidthCommand
    Inherits MyCommandRange

    Public Sub New(ByVal range As IRange)
        MyBase.New(range.EntireColumn)
    End Sub

    Public Overrides ReadOnly Property UndoText() As String
        Get
            Return My.Resources.Formatting_AutofitColumnWidth
        End Get
    End Property

    Protected Overrides ReadOnly Property UndoFlags() As SpreadsheetGear.Commands.CommandRangeUndoFlags
        Get
            Return CommandRangeUndoFlags.ColumnWidth
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        rng.AutoFit()
        Return True
    End Function
End Class

''' <summary>
''' Row counterpart of the autofit command: heights come from the row contents at execution time,
''' and the RowHeight undo flag is used.
''' </summary>
Public Class MyAutofitRowHeightCommand
    Inherits MyCommandRange

    Public Sub New(ByVal range As IRange)
        MyBase.New(range.EntireRow)
    End Sub

    Public Overrides ReadOnly Property UndoText() As String
        Get
            Return My.Resources.Formatting_AutofitRowHeight
        End Get
    End Property

    Protected Overrides ReadOnly Property UndoFlags() As SpreadsheetGear.Commands.CommandRangeUndoFlags
        Get
            Return CommandRangeUndoFlags.RowHeight
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        rng.AutoFit()
        Return True
    End Function
End Class

''' <summary>
''' One class serves both hiding and unhiding whole rows; the boolean chooses both the Hidden value
''' that is set and the undo text.
''' </summary>
Public Class MyHideRowsCommand
    Inherits MyCommandRange

    Private hidden As Boolean

    Public Sub New(ByVal range As IRange, ByVal hide As Boolean)
        MyBase.New(range.EntireRow)
        Me.hidden = hide
    End Sub

    Public Overrides ReadOnly Property UndoText() As String
        Get
            ' With hide True the label is the HideRows text; with False it is the UnhideRows text.
            Return If(hidden, My.Resources.Formatting_HideRows, My.Resources.Formatting_UnhideRows)
        End Get
    End Property

    Protected Overrides ReadOnly Property UndoFlags() As SpreadsheetGear.Commands.CommandRangeUndoFlags
        Get
            ' Hiding rows is reported under the same RowHeight flag that the row-height commands
            ' use, not under a separate visibility flag.
            Return CommandRangeUndoFlags.RowHeight
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        rng.Hidden = hidden
        Return True
    End Function
End Class

''' <summary>
''' Column counterpart of MyHideRowsCommand; it widens to EntireColumn and reports the ColumnWidth
''' undo flag.
''' </summary>
Public Class MyHideColumnsCommand
    Inherits MyCommandRange

    Private hidden As Boolean

    Public Sub New(ByVal range As IRange, ByVal hide As Boolean)
        MyBase.New(range.EntireColumn)
        Me.hidden = hide
    End Sub

    Public Overrides ReadOnly Property UndoText() As String
        Get
            Return If(hidden, My.Resources.Formatting_HideColumns, My.Resources.Formatting_UnhideColumns)
        End Get
    End Property

    Protected Overrides ReadOnly Property UndoFlags() As SpreadsheetGear.Commands.CommandRangeUndoFlags
        Get
            Return CommandRangeUndoFlags.ColumnWidth
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        rng.Hidden = hidden
        Return True
    End Function
End Class

''' <summary>
''' Locks or unlocks exactly the given cells, with no widening to rows or columns, under the Format
''' undo flag; the undo label is the same in both directions.
''' </summary>
Public Class MyLockCellsCommand
    Inherits MyCommandRange

    Private locked As Boolean

    Public Sub New(ByVal range As IRange, ByVal lock As Boolean)
        MyBase.New(range)
        Me.locked = lock
    End Sub

    Public Overrides ReadOnly Property UndoText() As String
        Get
            Return My.Resources.Formatting_LockCells
        End Get
    End Property

    Protected Overrides ReadOnly Property UndoFlags() As SpreadsheetGear.Commands.CommandRangeUndoFlags
        Get
            Return CommandRangeUndoFlags.Format
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        rng.Locked = locked
        Return True
    End Function
End Class

''' <summary>
''' Changes the worksheet's standard column width. The range serves only to reach its worksheet, and
''' the cells themselves are not changed.
''' </summary>
Public Class MyDefaultWidthCommand
    Inherits MyCommandRange

    Private Width As Double
    Private OldWidth As Double

    Public Sub New(ByVal range As IRange, ByVal Width As Double)
        MyBase.New(range)
        Me.Width = Width
        ' The previous width is read in the constructor, not in Execute. If the standard width
        ' changes between construction and execution, Undo restores the value seen at
        ' construction.
        Me.OldWidth = rng.Worksheet.StandardWidth
    End Sub

    Public Overrides ReadOnly Property UndoText() As String
        Get
            Return My.Resources.Undo_DefaultWidth
        End Get
    End Property

    ''' <summary>
    ''' Undo is written out explicitly because the change is on a worksheet property, and Undo
    ''' writes back the saved OldWidth.
    ''' </summary>
    Protected Overrides Function Undo() As Boolean
        rng.Worksheet.StandardWidth = OldWidth
        Return True
    End Function

    Protected Overrides Function Execute() As Boolean
        rng.Worksheet.StandardWidth = Width
        Return True
    End Function

    Public Overrides ReadOnly Property UndoSupport() As CommandUndoSupport
        Get
            Return CommandUndoSupport.RangeModified
        End Get
    End Property
End Class


''' <summary>
''' Hides or shows the worksheet that holds the range; the boolean picks the direction and the undo
''' label.
''' </summary>
Public Class MyHideSheetCommand
    Inherits MyCommandRange

    Private hidden As Boolean


    Public Sub New(ByVal range As IRange, ByVal hidden As Boolean)
        MyBase.New(range)
        Me.hidden = hidden


    End Sub

    Public Overrides ReadOnly Property UndoText() As String
        Get
            Return If(hidden, My.Resources.Formatting_HideSheet, My.Resources.Formatting_UnhideSheet)
        End Get
    End Property

    Protected Overrides Function Undo() As Boolean
        ' Undo derives the opposite state from the flag instead of a recorded prior state. With
        ' hidden True, Undo sets Visible; with hidden False, Undo sets Hidden.
        rng.Worksheet.Visible = If(Not hidden, SpreadsheetGear.SheetVisibility.Hidden, SpreadsheetGear.SheetVisibility.Visible)
        Return True
    End Function
    Protected Overrides Function Execute() As Boolean
        rng.Worksheet.Visible = If(hidden, SpreadsheetGear.SheetVisibility.Hidden, SpreadsheetGear.SheetVisibility.Visible)
        Return True
    End Function

    Public Overrides ReadOnly Property UndoSupport() As CommandUndoSupport
        Get
            Return CommandUndoSupport.RangeModified
        End Get
    End Property
End Class

''' <summary>
''' Points the sheet-level name QDV_System_VisibleArea at the given range's address, creating the
''' name when it is absent; Undo restores or removes it.
''' </summary>
Public Class MyVisibleAreaCommand
    Inherits MyCommandRange

    Private OldRefersTo As String


    Public Sub New(ByVal range As IRange)
        MyBase.New(range)
        ' An empty string marks that no name existed before Execute, and Undo relies on this
        ' marker to choose between restoring and deleting.
        OldRefersTo = ""


    End Sub

    Public Overrides ReadOnly Property UndoText() As String
        Get
            Return My.Resources.Undo_SetVisibleArea
        End Get
    End Property

    Protected Overrides Function Undo() As Boolean
        ' If Execute found an existing name, its earlier formula text is put back. Otherwise the
        ' name was created by Execute and is deleted.
        If OldRefersTo <> "" Then
            rng.Worksheet.Names("QDV_System_VisibleArea").RefersTo = OldRefersTo
        Else
            rng.Worksheet.Names("QDV_System_VisibleArea").Delete()
        End If

        Return True
    End Function
    Protected Overrides Function Execute() As Boolean
        ' The Names indexer yields Nothing when the name is absent, which is the case the
        ' following branch tests for.
        Dim name As SpreadsheetGear.IName = rng.Worksheet.Names("QDV_System_VisibleArea")
        If name IsNot Nothing Then
            ' The old formula is saved before being overwritten so that Undo can restore it
            ' exactly.
            OldRefersTo = name.RefersTo
            ' The formula is the range address prefixed with "=", the form a name's RefersTo
            ' takes.
            name.RefersTo = "=" & rng.Address
        Else
            rng.Worksheet.Names.Add("QDV_System_VisibleArea", "=" & rng.Address)
        End If

        Return True
    End Function

    Public Overrides ReadOnly Property UndoSupport() As CommandUndoSupport
        Get
            Return CommandUndoSupport.RangeModified
        End Get
    End Property
End Class

''' <summary>
''' Deletes the QDV_System_VisibleArea name while keeping its formula so that Undo can recreate it.
''' </summary>
Public Class MyRemoveVisibleAreaCommand
    Inherits MyCommandRange

    Private OldRefersTo As String

    Public Sub New(ByVal range As IRange)
        MyBase.New(range)
        OldRefersTo = ""
    End Sub

    Public Overrides ReadOnly Property UndoText() As String
        Get
            Return My.Resources.Undo_RemoveVisibleArea
        End Get
    End Property

    Protected Overrides Function Undo() As Boolean
        ' When Execute found no name, OldRefersTo is still empty, so Undo does nothing and still
        ' returns True.
        If OldRefersTo <> "" Then
            rng.Worksheet.Names.Add("QDV_System_VisibleArea", OldRefersTo)
        End If
        Return True
    End Function
    Protected Overrides Function Execute() As Boolean
        Dim name As SpreadsheetGear.IName = rng.Worksheet.Names("QDV_System_VisibleArea")

        If name IsNot Nothing Then
            ' The formula text is saved before Delete, because it can no longer be read once the
            ' name is gone.
            OldRefersTo = name.RefersTo
            name.Delete()
            Return True
        End If

        ' With no name to remove, Execute returns False and changes nothing.
        Return False
    End Function

    Public Overrides ReadOnly Property UndoSupport() As CommandUndoSupport
        Get
            Return CommandUndoSupport.RangeModified
        End Get
    End Property

End Class

''' <summary>
''' Renames the range's worksheet. The old name is read in the constructor, so Undo restores the
''' name the sheet had when the command was created.
''' </summary>
Public Class MyRenameSheetCommand
    Inherits MyCommandRange

    Private newName As String
    Private oldName As String

    Public Sub New(ByVal range As IRange, ByVal newName As String)
        MyBase.New(range)
        Me.newName = newName
        Me.oldName = range.Worksheet.Name
    End Sub

    Public Overrides ReadOnly Property UndoText() As String
        Get
            Return My.Resources.Overhead_Msg_RenameSheet
        End Get
    End Property

    Protected Overrides Function Undo() As Boolean
        Me.Range.Worksheet.Name = oldName
        Return True
    End Function
    Protected Overrides Function Execute() As Boolean
        Me.Range.Worksheet.Name = newName
        Return True
    End Function

    Public Overrides ReadOnly Property UndoSupport() As CommandUndoSupport
        Get
            ' This rename reports RangeEdited, while the other custom commands here report
            ' RangeModified.
            Return CommandUndoSupport.RangeEdited
        End Get
    End Property
End Class

''' <summary>
''' Renames the worksheet exactly like MyRenameSheetCommand, including its undo text; it differs
''' only in reporting RangeModified undo support.
''' </summary>
Public Class MyHyperLink
    Inherits MyCommandRange

    Private newName As String
    Private oldName As String

    Public Sub New(ByVal range As IRange, ByVal newName As String)
        MyBase.New(range)
        Me.newName = newName
        Me.oldName = range.Worksheet.Name
    End Sub

    Public Overrides ReadOnly Property UndoText() As String
        Get
            Return My.Resources.Overhead_Msg_RenameSheet
        End Get
    End Property

    Protected Overrides Function Undo() As Boolean
        Me.Range.Worksheet.Name = oldName
        Return True
    End Function
    Protected Overrides Function Execute() As Boolean
        Me.Range.Worksheet.Name = newName
        Return True
    End Function

    Public Overrides ReadOnly Property UndoSupport() As CommandUndoSupport
        Get
            Return CommandUndoSupport.RangeModified
        End Get
    End Property
End Class

''' <summary>
''' Wraps SpreadsheetGear's Insert command. Each instance gets a fresh GUID that serves as its
''' CommandID and as its DisplayText, while the readable label is exposed separately through
''' UndoText.
''' </summary>
Public Class MyInsertCommand
    Inherits SpreadsheetGear.Commands.CommandRange.Insert
    Implements I_MyCommandRange

    Private _CommandID As String
    Public ReadOnly Property CommandID As String Implements I_MyCommandRange.CommandID
        Get
            Return _CommandID
        End Get
    End Property

    Public ReadOnly Property UndoText As String Implements I_MyCommandRange.UndoText
        Get
            ' Columns are tested first. A whole-sheet range is both entire columns and entire
            ' rows, so it gets the insert-columns label.
            If Range.IsEntireColumns Then
                Return My.Resources.Undo_InsertColumns
            ElseIf Range.IsEntireRows Then
                Return My.Resources.ContextMenu_InsertRows
            Else
                Return My.Resources.Undo_InsertCells
            End If
        End Get
    End Property
    Public Sub New(ByVal range As SpreadsheetGear.IRange)
        MyBase.New(range)
        _CommandID = System.Guid.NewGuid.ToString
    End Sub
    ''' <summary>
    ''' down True shifts the existing cells down; False shifts them right. The one-argument
    ''' constructor leaves the direction to the base command.
    ''' </summary>
    Public Sub New(ByVal range As SpreadsheetGear.IRange, ByVal down As Boolean)
        MyBase.New(range, If(down, SpreadsheetGear.InsertShiftDirection.Down, SpreadsheetGear.InsertShiftDirection.Right))
        _CommandID = System.Guid.NewGuid.ToString
    End Sub

    ''' <summary>
    ''' DisplayText returns the GUID, not readable text, so the command can be matched by its ID.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayText As String
        Get
            Return _CommandID
        End Get
    End Property

End Class

''' <summary>
''' Wraps SpreadsheetGear's Delete command with the same GUID identity scheme. Its labels are chosen
''' in the same order, so a whole-sheet range gets the delete-columns text.
''' </summary>
Public Class MyDeleteCommand
    Inherits SpreadsheetGear.Commands.CommandRange.Delete
    Implements I_MyCommandRange

    Private _CommandID As String
    Public ReadOnly Property CommandID As String Implements I_MyCommandRange.CommandID
        Get
            Return _CommandID
        End Get
    End Property

    Public ReadOnly Property UndoText As String Implements I_MyCommandRange.UndoText
        Get
            If Range.IsEntireColumns Then
                Return My.Resources.Undo_DeleteColumns
            ElseIf Range.IsEntireRows Then
                Return My.Resources.Undo_DeleteRows
            Else
                Return My.Resources.Undo_DeleteCells
            End If
        End Get
    End Property
    Public Sub New(ByVal range As SpreadsheetGear.IRange)
        MyBase.New(range)
        _CommandID = System.Guid.NewGuid.ToString
    End Sub

    ''' <summary>
    ''' up True pulls the remaining cells up; False pulls them left.
    ''' </summary>
    Public Sub New(ByVal range As SpreadsheetGear.IRange, ByVal up As Boolean)
        MyBase.New(range, If(up, SpreadsheetGear.DeleteShiftDirection.Up, SpreadsheetGear.DeleteShiftDirection.Left))
        _CommandID = System.Guid.NewGuid.ToString
    End Sub

    Public Overrides ReadOnly Property DisplayText As String
        Get
            Return _CommandID
        End Get
    End Property

End Class

''' <summary>
''' Wraps SpreadsheetGear's Cut command, adding a per-instance GUID and a fixed Cut label.
''' </summary>
Public Class MyCutCommand
    Inherits SpreadsheetGear.Commands.CommandRange.Cut
    Implements I_MyCommandRange

    Private _CommandID As String
    Public ReadOnly Property CommandID As String Implements I_MyCommandRange.CommandID
        Get
            Return _CommandID
        End Get
    End Property


    Public ReadOnly Property UndoText As String Implements I_MyCommandRange.UndoText
        Get
            Return My.Resources.General_Cut
        End Get
    End Property

    Public Sub New(ByVal range As SpreadsheetGear.IRange)
        MyBase.New(range)
        _CommandID = System.Guid.NewGuid.ToString
    End Sub

    Public Overrides ReadOnly Property DisplayText As String
        Get
            Return _CommandID
        End Get
    End Property

End Class

''' <summary>
''' Wraps SpreadsheetGear's Copy command in the same way, with the Copy label.
''' </summary>
Public Class MyCopyCommand
    Inherits SpreadsheetGear.Commands.CommandRange.Copy
    Implements I_MyCommandRange

    Private _CommandID As String
    Public ReadOnly Property CommandID As String Implements I_MyCommandRange.CommandID
        Get
            Return _CommandID
        End Get
    End Property

    Public ReadOnly Property UndoText As String Implements I_MyCommandRange.UndoText
        Get
            Return My.Resources.General_Copy
        End Get
    End Property

    Public Sub New(ByVal range As SpreadsheetGear.IRange)
        MyBase.New(range)
        _CommandID = System.Guid.NewGuid.ToString
    End Sub

    Public Overrides ReadOnly Property DisplayText As String
        Get
            Return _CommandID
        End Get
    End Property

End Class

''' <summary>
''' Wraps SpreadsheetGear's Paste command, adding a GUID and the Paste label.
''' </summary>
Public Class MyPasteCommand
    Inherits SpreadsheetGear.Commands.CommandRange.Paste
    Implements I_MyCommandRange

    Private _CommandID As String
    Public ReadOnly Property CommandID As String Implements I_MyCommandRange.CommandID
        Get
            Return _CommandID
        End Get
    End Property

    Public ReadOnly Property UndoText As String Implements I_MyCommandRange.UndoText
        Get
            Return My.Resources.General_Paste
        End Get
    End Property

    Public Sub New(ByVal range As SpreadsheetGear.IRange)
        ' A target that spans the sheet's maximum columns and maximum rows is replaced by its
        ' top-left cell, range(0, 0), so the paste anchors at that single cell. Any smaller
        ' selection is passed through unchanged.
        MyBase.New(If(range.ColumnCount = range.WorkbookSet.MaxColumns And range.RowCount = range.WorkbookSet.MaxRows, range(0, 0), range))
        _CommandID = System.Guid.NewGuid.ToString
    End Sub

    Public Overrides ReadOnly Property DisplayText As String
        Get
            Return _CommandID
        End Get
    End Property

End Class


''' <summary>
''' Wraps SpreadsheetGear's PasteSpecial. The whole-sheet target is reduced to its top-left cell in
''' the same way as in MyPasteCommand, and the paste options are forwarded unchanged.
''' </summary>
Public Class MyPasteSpecialCommand
    Inherits SpreadsheetGear.Commands.CommandRange.PasteSpecial
    Implements I_MyCommandRange

    Private _CommandID As String
    Public ReadOnly Property CommandID As String Implements I_MyCommandRange.CommandID
        Get
            Return _CommandID
        End Get
    End Property

    Public ReadOnly Property UndoText As String Implements I_MyCommandRange.UndoText
        Get
            Return My.Resources.General_Paste
        End Get
    End Property
    Public Sub New(ByVal range As SpreadsheetGear.IRange, ByVal pasteType As SpreadsheetGear.PasteType, ByVal pasteOperation As SpreadsheetGear.PasteOperation, ByVal skipBlanks As Boolean, ByVal transpose As Boolean)
        MyBase.New(If(range.ColumnCount = range.WorkbookSet.MaxColumns And range.RowCount = range.WorkbookSet.MaxRows, range(0, 0), range), pasteType, pasteOperation, skipBlanks, transpose)
        _CommandID = System.Guid.NewGuid.ToString
    End Sub

    Public Overrides ReadOnly Property DisplayText As String
        Get
            Return _CommandID
        End Get
    End Property


    Public Overrides Sub Dispose()
        MyBase.Dispose()
    End Sub
End Class
''' <summary>
''' Paste-special whose undo and redo copy stored snapshots of the affected block. The paste itself
''' is a SpreadsheetGear PasteSpecial run through the supplied CommandManager, and the block before
''' and after it is kept in two scratch workbooks.
''' </summary>
Public Class MyPasteSpecialCommand2
    Inherits MyCommandRange


    Private _CommandID As String

    Private pasteType As SpreadsheetGear.PasteType
    Private pasteOperation As SpreadsheetGear.PasteOperation
    Private skipBlanks As Boolean
    Private transpose As Boolean
    ''' <summary>
    ''' Separates the first run, which reads the clipboard and pastes, from later redo runs, which
    ''' only copy back the after-snapshot.
    ''' </summary>
    Private Executed As Boolean = False
    Private InitialRange As IRange
    ''' <summary>
    ''' The target grown to fit the clipboard contents; both snapshots and both copy-backs use
    ''' exactly this block.
    ''' </summary>
    Private ExpandedRange As IRange
    Private RedoWorkbook As IWorkbook
    Private RedoRange As IRange

    Private UndoWorkbook As IWorkbook
    Private UndoRange As IRange

    ''' <summary>
    ''' Manager through which the inner PasteSpecial runs, so its success or failure decides whether
    ''' the redo snapshot is taken.
    ''' </summary>
    Private ActiveCommandManager As CommandManager

    Public Overrides ReadOnly Property UndoText() As String
        Get
            Return My.Resources.General_Paste
        End Get
    End Property

    Public Sub New(ByVal range As SpreadsheetGear.IRange, ByVal pasteType As SpreadsheetGear.PasteType, ByVal pasteOperation As SpreadsheetGear.PasteOperation, ByVal skipBlanks As Boolean, ByVal transpose As Boolean, ByVal ActiveCommandManager As CommandManager)
        MyBase.New(If(range.ColumnCount = range.WorkbookSet.MaxColumns And range.RowCount = range.WorkbookSet.MaxRows, range(0, 0), range))
        ' The same whole-sheet reduction is repeated here because VB requires MyBase.New to be the
        ' constructor's first statement, so range cannot be adjusted before that call.
        range = If(range.ColumnCount = range.WorkbookSet.MaxColumns And range.RowCount = range.WorkbookSet.MaxRows, range(0, 0), range)
        Me.InitialRange = range
        Me.pasteType = pasteType
        Me.pasteOperation = pasteOperation
        Me.skipBlanks = skipBlanks
        Me.transpose = transpose
        Me.ActiveCommandManager = ActiveCommandManager
    End Sub

    Protected Overrides Function Undo() As Boolean
        ' Copies the pre-paste snapshot back over the block, cell for cell, because the snapshot
        ' sits at the same row and column coordinates in the scratch sheet.
        UndoRange.Copy(ExpandedRange)
        Return True
    End Function

    Protected Overrides Function Execute() As Boolean

        If Executed Then
            ' On redo the after-snapshot is copied instead of re-reading the clipboard, so later
            ' clipboard changes do not affect redo.
            RedoRange.Copy(ExpandedRange)
            Return True
        End If

        Dim BaseData As IDataObject = Clipboard.GetDataObject
        Dim ClipBoardInfo As ClipBoardData = MyWbkViewUtility.EvaluateClipBoardText(Nothing, 0, 0, False, True)

        ' The block is as large as the bigger of target and clipboard in each direction. For
        ' example, a 2x3 target with 5 rows by 1 column on the clipboard gives 5 rows by 3
        ' columns.
        Dim NewRows As Integer = Math.Max(InitialRange.RowCount, ClipBoardInfo.NbRows)
        Dim Newcolumns As Integer = Math.Max(InitialRange.ColumnCount, ClipBoardInfo.NbCols)

        ' With transpose, the clipboard's columns become rows. The same example gives rows
        ' max(2,1)=2 and columns max(3,5)=5.
        If transpose Then
            NewRows = Math.Max(InitialRange.RowCount, ClipBoardInfo.NbCols)
            Newcolumns = Math.Max(InitialRange.ColumnCount, ClipBoardInfo.NbRows)
        End If

        Dim StartRow As Integer = InitialRange.Row
        Dim starCol As Integer = InitialRange.Column

        ' Cells takes zero-based, inclusive corners. Starting at row 4, column 2, a 5x3 block
        ' spans rows 4 to 8 and columns 2 to 4.
        ExpandedRange = InitialRange.Worksheet.Cells(StartRow, starCol, StartRow + NewRows - 1, starCol + Newcolumns - 1)

        ' The scratch workbook is added to the same WorkbookSet as the target, which Copy between
        ' the two ranges can then use.
        UndoWorkbook = InitialRange.WorkbookSet.Workbooks.Add()
        UndoWorkbook.FullName = "UndoRedo"

        Dim UndoWks As IWorksheet = UndoWorkbook.Worksheets(0)
        ' Mirrors ExpandedRange's coordinates on the scratch sheet so that the copies in both
        ' directions map each cell to its own position.
        UndoRange = UndoWks.Cells(ExpandedRange.Row, ExpandedRange.Column, ExpandedRange.Row + ExpandedRange.RowCount - 1, ExpandedRange.Column + ExpandedRange.ColumnCount - 1)


        ' The pre-paste snapshot must be taken before the inner paste runs, or Undo would restore
        ' the pasted data.
        ExpandedRange.Copy(UndoRange)

        ' Execute base command
        Dim bCmd As New SpreadsheetGear.Commands.CommandRange.PasteSpecial(InitialRange, pasteType, pasteOperation, skipBlanks, transpose)


        ' If the inner command fails, Execute returns False before the redo snapshot exists, and
        ' Executed stays False.
        If Not ActiveCommandManager.Execute(bCmd) Then Return False

        RedoWorkbook = InitialRange.WorkbookSet.Workbooks.Add()
        RedoWorkbook.FullName = "UndoRedo"

        Dim RedoWks As IWorksheet = RedoWorkbook.Worksheets(0)
        RedoRange = RedoWks.Cells(ExpandedRange.Row, ExpandedRange.Column, ExpandedRange.Row + ExpandedRange.RowCount - 1, ExpandedRange.Column + ExpandedRange.ColumnCount - 1)

        ' Captures the pasted result; later redo runs replay this copy.
        ExpandedRange.Copy(RedoRange)

        Executed = True
        Return True
    End Function

    Public Overrides ReadOnly Property UndoSupport() As CommandUndoSupport
        Get
            Return CommandUndoSupport.RangeModified
        End Get
    End Property


    ''' <summary>
    ''' Closes the scratch workbooks. Each one exists only once Execute has reached the point where
    ''' it is created, hence the Nothing checks.
    ''' </summary>
    Public Overrides Sub Dispose()

        If RedoWorkbook IsNot Nothing Then RedoWorkbook.Close()

        If UndoWorkbook IsNot Nothing Then UndoWorkbook.Close()


        MyBase.Dispose()
    End Sub
End Class



''' <summary>
''' Plain paste on top of the snapshot mechanism: it pastes everything, with no operation, no blank
''' skipping and no transpose.
''' </summary>
Public Class MyPasteCommand2
    Inherits MyPasteSpecialCommand2


    Public Sub New(ByVal Range As SpreadsheetGear.IRange, ByVal ActiveCommandManager As CommandManager)
        MyBase.New(Range, SpreadsheetGear.PasteType.All, SpreadsheetGear.PasteOperation.None, False, False, ActiveCommandManager)
    End Sub


End Class


''' <summary>
''' Wraps SpreadsheetGear's Clear command with a GUID identity and the clear-all label.
''' </summary>
Public Class MyClearCommand
    Inherits SpreadsheetGear.Commands.CommandRange.Clear
    Implements I_MyCommandRange

    Private _CommandID As String
    Public ReadOnly Property CommandID As String Implements I_MyCommandRange.CommandID
        Get
            Return _CommandID
        End Get
    End Property

    Public ReadOnly Property UndoText As String Implements I_MyCommandRange.UndoText
        Get
            Return My.Resources.Undo_ClearAll
        End Get
    End Property

    Public Sub New(ByVal range As SpreadsheetGear.IRange)
        MyBase.New(range)
        _CommandID = System.Guid.NewGuid.ToString
    End Sub

    Public Overrides ReadOnly Property DisplayText As String
        Get
            Return _CommandID
        End Get
    End Property

End Class


''' <summary>
''' Wraps ClearContents in the same way, with its own label.
''' </summary>
Public Class MyClearContentsCommand
    Inherits SpreadsheetGear.Commands.CommandRange.ClearContents
    Implements I_MyCommandRange

    Private _CommandID As String
    Public ReadOnly Property CommandID As String Implements I_MyCommandRange.CommandID
        Get
            Return _CommandID
        End Get
    End Property

    Public ReadOnly Property UndoText As String Implements I_MyCommandRange.UndoText
        Get
            Return My.Resources.Undo_ClearContents
        End Get
    End Property

    Public Sub New(ByVal range As SpreadsheetGear.IRange)
        MyBase.New(range)
        _CommandID = System.Guid.NewGuid.ToString
    End Sub

    Public Overrides ReadOnly Property DisplayText As String
        Get
            Return _CommandID
        End Get
    End Property

End Class

''' <summary>
''' Wraps ClearFormats in the same way, with its own label.
''' </summary>
Public Class MyClearFormatsCommand
    Inherits SpreadsheetGear.Commands.CommandRange.ClearFormats
    Implements I_MyCommandRange

    Private _CommandID As String
    Public ReadOnly Property CommandID As String Implements I_MyCommandRange.CommandID
        Get
            Return _CommandID
        End Get
    End Property

    Public ReadOnly Property UndoText As String Implements I_MyCommandRange.UndoText
        Get
            Return My.Resources.Undo_ClearFormats
        End Get
    End Property

    Public Sub New(ByVal range As SpreadsheetGear.IRange)
        MyBase.New(range)
        _CommandID = System.Guid.NewGuid.ToString
    End Sub

    Public Overrides ReadOnly Property DisplayText As String
        Get
            Return _CommandID
        End Get
    End Property

End Class

Public Class MyInsertCommandMergedCells
    Inherits MyInsertCommand


    ''' <summary>
    ''' VB runs field initializers after the base constructor, so this starts as the base command's
    ''' undo support, and Execute may lower it later.
    ''' </summary>
    Private SupportsUndo As CommandUndoSupport = MyBase.UndoSupport

    Public Sub New(ByVal range As SpreadsheetGear.IRange)
        MyBase.New(range)
    End Sub
    Public Sub New(ByVal range As SpreadsheetGear.IRange, ByVal down As Boolean)
        MyBase.New(range, down)
    End Sub

    ''' <summary>
    ''' This returns the SupportsUndo field. It starts from the base undo support and is set to None when merged cells are found.
    ''' </summary>
    Public Overrides ReadOnly Property UndoSupport() As CommandUndoSupport
        Get
            Return SupportsUndo
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        Dim Action As InsertAndDelete.ColsRowsCells = InsertAndDelete.ColsRowsCells.InsertCells

        ' Only inserts of entire columns or entire rows go through merge handling; a partial cell
        ' range returns the base result directly.
        If Range.IsEntireColumns Then
            Action = InsertAndDelete.ColsRowsCells.InsertColumns
        ElseIf Range.IsEntireRows Then
            Action = InsertAndDelete.ColsRowsCells.InsertRows
        Else
            Return MyBase.Execute()
        End If

        Dim MyMergedRanges As New InsertAndDelete.MergedRangeCoordinates

        ' Unmerges the merged areas affected by the insert and records their coordinates so that
        ' they can be rebuilt afterwards.
        MyMergedRanges = InsertAndDelete.GetMergedCellsInfoAndUnmerge(Range.Worksheet, Range, Action, False)

        If MyMergedRanges.TableOfRanges.Count > 0 Then
            ' Once any merged area has been taken apart, the command reports no undo support for
            ' the rest of its life.
            SupportsUndo = CommandUndoSupport.None
        End If


        Dim ret As Boolean = MyBase.Execute()

        ' Merges are rebuilt shifted by the number of columns or rows inserted, for example 3
        ' after inserting three entire rows. If the insert failed, the shift is 0 and the merges
        ' return to their old places.
        InsertAndDelete.RestoreMergedCells(Range.Worksheet, MyMergedRanges, If(ret, If(Range.IsEntireColumns, Range.ColumnCount, Range.RowCount), 0))

        ' Reselects the inserted range after the merges are rebuilt.
        Range.Select()
        Range.Select()

        Return ret
    End Function

End Class

''' <summary>
''' Delete counterpart of the merged-cell insert. It passes True to the unmerge step and shifts the
''' rebuilt merges back by the number removed.
''' </summary>
Public Class MyDeleteCommandMergedCells
    Inherits MyDeleteCommand


    Private SupportsUndo As CommandUndoSupport = MyBase.UndoSupport

    Public Sub New(ByVal range As SpreadsheetGear.IRange)
        MyBase.New(range)
    End Sub
    Public Sub New(ByVal range As SpreadsheetGear.IRange, ByVal up As Boolean)
        MyBase.New(range, up)
    End Sub

    Public Overrides ReadOnly Property UndoSupport() As CommandUndoSupport
        Get
            Return SupportsUndo
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean

        ' Action takes the same Insert values used by the insert variant; only the final True
        ' argument of the unmerge call differs.
        Dim Action As InsertAndDelete.ColsRowsCells = InsertAndDelete.ColsRowsCells.InsertCells

        If Range.IsEntireColumns Then
            Action = InsertAndDelete.ColsRowsCells.InsertColumns
        ElseIf Range.IsEntireRows Then
            Action = InsertAndDelete.ColsRowsCells.InsertRows
        Else
            Return MyBase.Execute()
        End If

        Dim MyMergedRanges As New InsertAndDelete.MergedRangeCoordinates


        MyMergedRanges = InsertAndDelete.GetMergedCellsInfoAndUnmerge(Range.Worksheet, Range, Action, True)


        If MyMergedRanges.TableOfRanges.Count > 0 Then
            SupportsUndo = CommandUndoSupport.None
        End If

        Dim ret As Boolean = MyBase.Execute()

        ' A negative shift moves merges back, for example -2 after deleting two entire columns,
        ' and 0 if the delete failed.
        InsertAndDelete.RestoreMergedCells(Range.Worksheet, MyMergedRanges, If(ret, If(Range.IsEntireColumns, -Range.ColumnCount, -Range.RowCount), 0))

        Return ret
    End Function

End Class

''' <summary>
''' Cut with merge handling for entire rows or columns; the merges are rebuilt in place afterwards.
''' </summary>
Public Class MyCutCommandMergedCells
    Inherits MyCutCommand


    Private SupportsUndo As CommandUndoSupport = MyBase.UndoSupport


    Public Sub New(ByVal range As SpreadsheetGear.IRange)
        MyBase.New(range)
    End Sub

    Public Overrides ReadOnly Property UndoSupport() As CommandUndoSupport
        Get
            Return SupportsUndo
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean

        Dim Action As InsertAndDelete.ColsRowsCells = InsertAndDelete.ColsRowsCells.InsertCells

        If Range.IsEntireColumns Then
            Action = InsertAndDelete.ColsRowsCells.InsertColumns
        ElseIf Range.IsEntireRows Then
            Action = InsertAndDelete.ColsRowsCells.InsertRows
        Else
            Return MyBase.Execute()
        End If

        Dim MyMergedRanges As New InsertAndDelete.MergedRangeCoordinates


        MyMergedRanges = InsertAndDelete.GetMergedCellsInfoAndUnmerge(Range.Worksheet, Range, Action, True)

        If MyMergedRanges.TableOfRanges.Count > 0 Then
            SupportsUndo = CommandUndoSupport.None
        End If

        Dim ret As Boolean = MyBase.Execute()

        ' A cut does not shift rows or columns, so the merges are restored at their original
        ' coordinates with offset 0.
        InsertAndDelete.RestoreMergedCells(Range.Worksheet, MyMergedRanges, 0)

        Return ret
    End Function

End Class

''' <summary>
''' Paste with the same merge handling as the cut variant, applied to the target after the
''' whole-sheet reduction in MyPasteCommand.
''' </summary>
Public Class MyPasteCommandMergedCells
    Inherits MyPasteCommand


    Private SupportsUndo As CommandUndoSupport = MyBase.UndoSupport


    Public Sub New(ByVal range As SpreadsheetGear.IRange)
        MyBase.New(range)
    End Sub

    Public Overrides ReadOnly Property UndoSupport() As CommandUndoSupport
        Get
            Return SupportsUndo
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean

        Dim Action As InsertAndDelete.ColsRowsCells = InsertAndDelete.ColsRowsCells.InsertCells

        If Range.IsEntireColumns Then
            Action = InsertAndDelete.ColsRowsCells.InsertColumns
        ElseIf Range.IsEntireRows Then
            Action = InsertAndDelete.ColsRowsCells.InsertRows
        Else
            Return MyBase.Execute()
        End If

        Dim MyMergedRanges As New InsertAndDelete.MergedRangeCoordinates


        MyMergedRanges = InsertAndDelete.GetMergedCellsInfoAndUnmerge(Range.Worksheet, Range, Action, True)

        If MyMergedRanges.TableOfRanges.Count > 0 Then
            SupportsUndo = CommandUndoSupport.None
        End If

        Dim ret As Boolean = MyBase.Execute()

        ' As with cut, pasting does not shift the sheet, so the recorded merges are rebuilt where
        ' they were.
        InsertAndDelete.RestoreMergedCells(Range.Worksheet, MyMergedRanges, 0)

        Return ret
    End Function

End Class
