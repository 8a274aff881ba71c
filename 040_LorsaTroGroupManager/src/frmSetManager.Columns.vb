' Provides the column-editing interface for the list of sets shown in wbView1. It reads the field
' definitions, lists visible and invisible columns, and inserts, removes, pastes and moves
' columns. It also writes formats, widths and horizontal alignment back to the set database. Most
' edits hand wbView1, VarCols and a GroupDB callback to WbkViewColumns, which changes the sheet
' and calls back to store the result. The list is reloaded when the helper reports a change.
' Errors are reported through Utility.MyError rather than rethrown, and ColumnsToPaste carries the
' fields cut by ColumnsRemove until ColumnsPaste uses them.
Imports SpreadsheetGear
Imports MelneRia

Partial Public Class frmSetManager

#Region "Interface IEditColumns"

    ''' <summary>
    ''' The fields of the set database (its column definitions), read again from the database.
    ''' </summary>
    Public Function GetColumnDefinitionMap() As Dictionary(Of String, QDAPI.ColumnDefiner) Implements IEditColumns.GetColumnDefinitionMap
        ' Without an open database an empty map is returned, so callers can iterate the result
        ' without a null check.
        If GroupDB Is Nothing Then Return New Dictionary(Of String, QDAPI.ColumnDefiner)
        Return GroupDB.GetColumnDefinitionMap(True)
    End Function

    Public Function GetAllColumns() As SortedList(Of String, String) Implements IEditColumns.GetAllColumns
        ' If the helper throws, the error is reported and Nothing is returned, so callers must
        ' allow for a missing list; the three getters below behave the same way.
        Dim result As SortedList(Of String, String) = Nothing
        Try
            result = WbkViewColumns.GetAllColumns(VarCols, False, False)
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
        Return result
    End Function

    Friend Function GetAllSetOfFields() As SortedList(Of String, String) Implements IEditColumns.GetAllSetOfFields
        Dim result As SortedList(Of String, String) = Nothing
        Try
            result = WbkViewColumns.GetAllSetOfFields(VarCols)
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
        Return result
    End Function

    Public Function GetInvisibleColumns() As SortedList(Of String, String) Implements IEditColumns.GetInvisibleColumns
        Dim result As SortedList(Of String, String) = Nothing
        Try
            result = WbkViewColumns.GetInvisibleColumns(VarCols)
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
        Return result
    End Function

    Friend Function GetInvisibleSetOfFields() As SortedList(Of String, String) Implements IEditColumns.GetInvisibleSetOfFields
        Dim result As SortedList(Of String, String) = Nothing
        Try
            result = WbkViewColumns.GetInvisibleSetOfFields(VarCols)
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Shows the given fields at the selected column of the list of sets.
    ''' </summary>
    Friend Sub ColumnsInsert(Columns As String()) Implements IEditColumns.ColumnsInsert
        Try
            ' The workbooks are unprotected so the helper can change the protected sheet, and the
            ' Finally block protects them again even when the helper throws or reports no change.
            UnprotectWorkbooks()
            ' SetColumnPositions is passed as the callback that writes the new field order to the
            ' database, and the list is reloaded only when the helper returns True.
            If WbkViewColumns.ColumnsInsert(wbView1, VarCols, Columns, AddressOf GroupDB.SetColumnPositions, QDAPI.Estimate.View.NotSet) Then
                LoadListOfSets(-1, True)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            ProtectWorkBooks()
        End Try
    End Sub

    ''' <summary>
    ''' Hides the selected fields of the list; with cut, they are kept to be pasted elsewhere.
    ''' </summary>
    Friend Sub ColumnsRemove(cut As Boolean) Implements IEditColumns.ColumnsRemove
        Try
            UnprotectWorkbooks()
            ' ColumnsToPaste is handed to the helper so that, with cut, the removed fields stay
            ' there for a later ColumnsPaste; this call passes View.All where the others pass
            ' View.NotSet.
            If WbkViewColumns.ColumnsRemove(wbView1, VarCols, cut, AddressOf GroupDB.SetColumnPositions, QDAPI.Estimate.View.All, ColumnsToPaste, Nothing, Nothing) Then
                LoadListOfSets(-1, True)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            ProtectWorkBooks()
        End Try
    End Sub

    Friend Sub ColumnsPaste() Implements IEditColumns.ColumnsPaste
        Try
            UnprotectWorkbooks()
            ' The paste returns no result, so the list is reloaded after every paste that does not
            ' throw, even if ColumnsToPaste held nothing.
            WbkViewColumns.ColumnsPaste(wbView1, VarCols, ColumnsToPaste, AddressOf GroupDB.SetColumnPositions, QDAPI.Estimate.View.NotSet, Me)
            LoadListOfSets(-1, True)
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            ProtectWorkBooks()
        End Try
    End Sub

    Friend Sub ColumnsLeft() Implements IEditColumns.ColumnsLeft
        Try
            UnprotectWorkbooks()
            If WbkViewColumns.ColumnsLeft(wbView1, VarCols, AddressOf GroupDB.SetColumnPositions, QDAPI.Estimate.View.NotSet, FirstDataColumn, Nothing) Then
                ' The column is read before the reload so the selection can be put back on the
                ' moved column afterwards.
                Dim column As Integer = wbView1.RangeSelection.Column
                LoadListOfSets(-1, False)
                ' The moved column stays selected, from the header row to the last set.
                wbView1.RangeSelection = GroupSheet.Range(1, column, Math.Max(1, MaxRow), column)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            ProtectWorkBooks()
        End Try
    End Sub

    Friend Sub ColumnsRight() Implements IEditColumns.ColumnsRight
        Try
            UnprotectWorkbooks()
            If WbkViewColumns.ColumnsRight(wbView1, VarCols, AddressOf GroupDB.SetColumnPositions, QDAPI.Estimate.View.NotSet, Nothing) Then
                Dim column As Integer = wbView1.RangeSelection.Column
                LoadListOfSets(-1, False)
                ' Math.Max(1, MaxRow) keeps the range valid when the list has no set rows, for
                ' example with MaxRow 0 the selection becomes rows 1 to 1 of that column.
                wbView1.RangeSelection = GroupSheet.Range(1, column, Math.Max(1, MaxRow), column)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            ProtectWorkBooks()
        End Try
    End Sub

    Friend Sub ColumnsDefaultFormat() Implements IEditColumns.ColumnsDefaultFormat
        Try
            ' Unlike the column moves, no workbook is unprotected here; the database callback
            ' resets the definitions and the reload then shows the defaults.
            If WbkViewColumns.ColumnsDefaultFormat(AddressOf GroupDB.SetColumnDefinitionToDefault, QDAPI.Estimate.View.NotSet) Then
                LoadListOfSets(-1, True)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Friend Sub ColumnsDefaultTitles() Implements IEditColumns.ColumnsDefaultTitles
        Try
            ' UpdateShownNames is the callback that writes the default titles, and the reload
            ' shows them when the helper reports a change.
            If WbkViewColumns.ColumnsDefaultTitles(AddressOf GroupDB.UpdateShownNames) Then
                LoadListOfSets(-1, True)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the widths of the selected columns (set by the connector) in the field definitions.
    ''' </summary>
    Friend Sub ColumnWidth() Implements IEditColumns.ColumnWidth
        Try
            ' The current selection decides which columns are stored; the list is not reloaded
            ' afterwards.
            WbkViewColumns.ColumnsWidthStore(wbView1, VarCols, AddressOf GroupDB.SetColumnDefinition, QDAPI.Estimate.View.NotSet, wbView1.RangeSelection, Nothing)
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Both layout members have empty bodies, so saving or loading a layout does nothing for this
    ''' form.
    ''' </summary>
    Private Sub ColumnsSaveLayout() Implements IEditColumns.ColumnsSaveLayout
    End Sub

    Private Sub ColumnsLoadLayout() Implements IEditColumns.ColumnsLoadLayout
    End Sub

#End Region

    ''' <summary>
    ''' Keeps the format given to the selected columns (by the connector) in the field definitions.
    ''' </summary>
    Friend Sub FormatCells(ByVal Format As MelneRia.FormatCellsData)
        Try
            ' The Format value is stored for the selected columns through SetColumnDefinition, and
            ' the list is not reloaded afterwards.
            WbkViewColumns.FormatCellsStore(wbView1, VarCols, AddressOf GroupDB.SetColumnDefinition, QDAPI.Estimate.View.NotSet, Format, Nothing)
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the horizontal alignment given to the selected columns in their field definitions.
    ''' </summary>
    Friend Sub HorAlignmentChanged(ByVal HorAlign As HAlign)
        ' Every area of a multiple selection is walked column by column, so a selection made of
        ' separate blocks updates each of its columns.
        For Each Area As IRange In wbView1.RangeSelection.Areas
            For nCol As Integer = Area.Column To Area.Column + Area.ColumnCount - 1
                ' A column is used only when VarInfoOnPosition maps it to a field that VarCols
                ' still holds; for example, selecting columns 3 to 5 where only 3 and 5 are mapped
                ' updates two definitions and skips column 4.
                If VarInfoOnPosition.ContainsKey(nCol) AndAlso VarCols.ContainsKey(VarInfoOnPosition(nCol)) Then
                    Dim ColDef As QDAPI.ColumnDefiner = VarCols(VarInfoOnPosition(nCol))
                    ColDef.HAlign = HorAlign
                    ' Each matching definition is written with its own call, and nothing here
                    ' reloads the list.
                    GroupDB.SetColumnDefinition(ColDef, False, False)
                End If
            Next
        Next
    End Sub

End Class
