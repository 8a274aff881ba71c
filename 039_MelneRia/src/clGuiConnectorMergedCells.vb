' Handles insertion and deletion for sheets with merged cells. Whole rows and columns go through
' the merged-cell commands, while partial cell shifts use the plain commands. ChangesDone is set
' only when the command reports success, so a refused or failed operation leaves the changed state
' as it was.
Option Explicit On 
Option Strict On

Imports IxdazaAPI.Api

Public Class clGuiConnectorMergedCells

    Inherits clGuiConnector
    Public Sub New(ByVal MyAPI As QDAPI.Common, ByVal mainform As Elegant.Ui.MainForm, ByVal wbview As MyWorkbookView, ByVal clUndo As clUndoBase2, ByVal TemporaryFileNameForExport As String, Optional ByVal CheckForMultiLanguageOnExport As Boolean = False, Optional ByVal SetCurrentConnector As SetCurrentConnectorDelegate = Nothing)
        MyBase.New(MyAPI, mainform, wbview, clUndo, TemporaryFileNameForExport, CheckForMultiLanguageOnExport, SetCurrentConnector)
    End Sub

    Public Overrides Sub InsertCells(ByVal Direction As frmInsertDeleteCells.InsertDeleteType)
        Select Case Direction
            Case frmInsertDeleteCells.InsertDeleteType.CellsHorizontal, frmInsertDeleteCells.InsertDeleteType.CellsVertical
                ' The Boolean is True when cells shift vertically and False when they shift
                ' horizontally.
                If commandLauncher.ExcelInsertCells(wbview.RangeSelection, Direction = frmInsertDeleteCells.InsertDeleteType.CellsVertical) Then ChangesDone = True

            Case frmInsertDeleteCells.InsertDeleteType.EntireColumn
                ' EntireColumn widens the selection to every column it touches, so a partial
                ' selection still inserts full columns.
                If commandLauncher.ExcelInsertMergedCells(wbview.RangeSelection.EntireColumn) Then ChangesDone = True

            Case frmInsertDeleteCells.InsertDeleteType.EntireRow
                If commandLauncher.ExcelInsertMergedCells(wbview.RangeSelection.EntireRow) Then ChangesDone = True
        End Select
    End Sub

    Public Overrides Sub DeleteCells(ByVal Direction As frmInsertDeleteCells.InsertDeleteType)
        Select Case Direction
            Case frmInsertDeleteCells.InsertDeleteType.CellsHorizontal, frmInsertDeleteCells.InsertDeleteType.CellsVertical
                If commandLauncher.ExcelDeleteCells(wbview.RangeSelection, Direction = frmInsertDeleteCells.InsertDeleteType.CellsVertical) Then ChangesDone = True

            Case frmInsertDeleteCells.InsertDeleteType.EntireColumn
                If commandLauncher.ExcelDeleteMergedCells(wbview.RangeSelection.EntireColumn) Then ChangesDone = True

            Case frmInsertDeleteCells.InsertDeleteType.EntireRow
                If commandLauncher.ExcelDeleteMergedCells(wbview.RangeSelection.EntireRow) Then ChangesDone = True
        End Select
    End Sub

    Public Overrides Sub InsertRows()
        ' Same path as InsertCells with EntireRow, so toolbar and dialog insertion behave alike.
        If commandLauncher.ExcelInsertMergedCells(wbview.RangeSelection.EntireRow) Then ChangesDone = True
    End Sub

    Public Overrides Sub InsertColumns()
        If commandLauncher.ExcelInsertMergedCells(wbview.RangeSelection.EntireColumn) Then ChangesDone = True
    End Sub

    Public Overrides Sub DeleteRows()
        ' Same path as DeleteCells with EntireRow; every row the selection touches is removed.
        If commandLauncher.ExcelDeleteMergedCells(wbview.RangeSelection.EntireRow) Then ChangesDone = True
    End Sub

    Public Overrides Sub DeleteColumns()
        If commandLauncher.ExcelDeleteMergedCells(wbview.RangeSelection.EntireColumn) Then ChangesDone = True
    End Sub

End Class
