' Shared helpers that list, insert, remove, move, resize and format the columns of a
' SpreadsheetGear view whose layout is held in a dictionary of ColumnDefiner objects keyed by
' column id. Each operation edits the ColumnDefiner objects and VarCols entries, then passes the
' new positions or definitions to a caller-supplied delegate, which stores them for the given
' view. Sheet columns are mapped to definers through VarInfoOnPosition when the caller passes it,
' and through Utility.ColDefOnPosition otherwise. Cut and paste span two calls: ColumnsRemove with
' cut fills ColumnsToPaste, and a later ColumnsPaste inserts those ids and clears the array.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

Imports QDAPI
Imports Ixdaza.CommonApi
Imports LorsaTro.Common.Utility

Public Class WbkViewColumns
    ''' <summary>
    ''' Delegate types through which callers supply storing and refresh behaviour, so this class
    ''' never writes to the view itself.
    ''' </summary>
    Public Delegate Sub UpdateShownNamesSub(Languages As List(Of String), Overwrite As Boolean)
    Public Delegate Sub SetColumnDefinitionSub(ByVal view As QDAPI.Estimate.View, ByVal ColumnsDefinition As QDAPI.ColumnDefiner, ByVal recreateView As Boolean)
    Public Delegate Sub SetColumnPositionsSub(ByVal view As QDAPI.Estimate.View, ByVal colPositions As Dictionary(Of String, Integer))
    Public Delegate Sub SetColumnDefinitionToDefaultSub(ByVal view As QDAPI.Estimate.View)
    Public Delegate Sub FillInfoOnPositionTablesSub()

    ''' <summary>
    ''' Builds a sorted map from display name to column id for allowed, non-system columns that pass
    ''' the progress check but have no sheet position (PositionOfField below 1).
    ''' </summary>
    Public Shared Function GetInvisibleColumns(VarCols As Dictionary(Of String, ColumnDefiner)) As Generic.SortedList(Of String, String)
        Dim lcfList As New Generic.SortedList(Of String, String)
        For Each Column As ColumnDefiner In VarCols.Values
            If Column.PositionOfField < 1 AndAlso Column.Allowed = 1 AndAlso Not Column.ReservedForSystem AndAlso
                Column.IsVisibleRelatedToProgress() Then
                ' Duplicate display names get "1" appended until unique, so three unplaced columns
                ' all named "Price" become keys "Price", "Price1" and "Price11".
                If lcfList.ContainsKey(Column.ShownNameCur) Then
                    Dim Key As String = Column.ShownNameCur & "1"
                    While lcfList.ContainsKey(Key)
                        Key &= "1"
                    End While
                    Call lcfList.Add(Key, Column.ColumnId)
                Else
                    Call lcfList.Add(Column.ShownNameCur, Column.ColumnId)
                End If
            End If
        Next
        Return lcfList
    End Function

    ''' <summary>
    ''' Like GetInvisibleColumns but also includes placed columns; with ForReports a column whose
    ''' AllowedDef is 4 counts as allowed too.
    ''' </summary>
    Public Shared Function GetAllColumns(VarCols As Dictionary(Of String, ColumnDefiner), Optional ByRef VisibleMin As Boolean = False, Optional ForReports As Boolean = False) As Generic.SortedList(Of String, String)
        Dim ColumnList As New Generic.SortedList(Of String, String)
        For Each Column As ColumnDefiner In VarCols.Values
            If (Column.Allowed = 1 Or (Column.AllowedDef = 4 And ForReports)) And Not Column.ReservedForSystem And
                Column.IsVisibleRelatedToProgress() Then
                ' Only the first column with a given display name can get the "/position" suffix;
                ' later duplicates are stored under the padded key with the bare id.
                If ColumnList.ContainsKey(Column.ShownNameCur) Then
                    Dim Key As String = Column.ShownNameCur & "1"
                    While ColumnList.ContainsKey(Key)
                        Key &= "1"
                    End While
                    Call ColumnList.Add(Key, Column.ColumnId)
                Else
                    Dim ID As String
                    ' With VisibleMin the value carries the position, e.g. "Qty/3", or "Qty/0" for
                    ' an unplaced column; callers must split on "/" to get the id back.
                    If VisibleMin Then
                        ID = Column.ColumnId & "/" & Column.PositionOfField
                    Else
                        ID = Column.ColumnId
                    End If
                    Call ColumnList.Add(Column.ShownNameCur, ID)
                End If
            End If
        Next
        Return ColumnList
    End Function

    ''' <summary>
    ''' Returns the field sets that have no visible, placed member, keyed by set name with the
    ''' SetOfFields value.
    ''' </summary>
    Public Shared Function GetInvisibleSetOfFields(VarCols As Dictionary(Of String, ColumnDefiner)) As Generic.SortedList(Of String, String)
        Dim lcfList As New Generic.SortedList(Of String, String)
        For Each Column As ColumnDefiner In VarCols.Values
            ' First pass collects every set named by an allowed column; when several columns share
            ' a set name, the first one found supplies the value.
            If Column.SetOfFields <> "" AndAlso Column.Allowed = 1 Then
                If Not lcfList.ContainsKey(Column.SetOfFieldNameL) Then Call lcfList.Add(Column.SetOfFieldNameL, Column.SetOfFields)
            End If
        Next
        ' Second pass drops any set that has at least one member with a position above 0 and
        ' Visible = 1, whether or not that member is allowed.
        For Each Column As ColumnDefiner In VarCols.Values
            If Column.SetOfFields <> "" And Column.PositionOfField > 0 And Column.Visible = 1 Then
                If lcfList.ContainsKey(Column.SetOfFieldNameL) Then Call lcfList.Remove(Column.SetOfFieldNameL)
            End If
        Next
        Return lcfList
    End Function
    ''' <summary>
    ''' Same collection as the first pass of GetInvisibleSetOfFields, without the Allowed filter, so
    ''' it lists every named set.
    ''' </summary>
    Public Shared Function GetAllSetOfFields(VarCols As Dictionary(Of String, ColumnDefiner)) As Generic.SortedList(Of String, String)
        Dim lcfList As New Generic.SortedList(Of String, String)
        For Each Column As ColumnDefiner In VarCols.Values
            If Column.SetOfFields <> "" Then
                If Not lcfList.ContainsKey(Column.SetOfFieldNameL) Then Call lcfList.Add(Column.SetOfFieldNameL, Column.SetOfFields)
            End If
        Next
        Return lcfList
    End Function
    ''' <summary>
    ''' Inserts the given column ids as a block starting at the selected sheet column and shifts
    ''' every column at or after that point right by the block's total width.
    ''' </summary>
    Public Shared Function ColumnsInsert(wbView As WorkbookView, VarCols As Dictionary(Of String, ColumnDefiner),
                                         Columns() As String, SetColumnPositions As SetColumnPositionsSub,
                                         view As QDAPI.Estimate.View) As Boolean
        If Not CheckIsColumnsInsertAllowed(wbView.RangeSelection) Then Return False

        Dim valuesAllColumns As New Dictionary(Of String, Integer)
        Dim RowInPositions As New Dictionary(Of String, Integer)
        Dim FirstColumn As Integer = wbView.RangeSelection.Column

        ' Ids missing from VarCols are skipped and add no width. Each inserted column takes the
        ' next free position and advances by its own NrOfPositions, so A (1 wide) then B (2 wide)
        ' at column 3 get positions 3 and 4.
        For Each colName As String In Columns
            If VarCols.ContainsKey(colName) Then
                Dim Col As ColumnDefiner = VarCols.Item(colName)
                RowInPositions.Add(colName, FirstColumn)
                FirstColumn += Col.NrOfPositions
            End If
        Next
        ' Total width of the inserted block: 3 in the example above.
        Dim ColCount As Integer = FirstColumn - wbView.RangeSelection.Column

        ' Reset because the previous loop advanced FirstColumn past the block.
        FirstColumn = wbView.RangeSelection.Column
        ' The shift must come before the inserted columns take their new positions within the same
        ' pass, so an existing column at 3 moves to 6 while the inserted ones land at 3 and 4.
        For Each Col As ColumnDefiner In VarCols.Values
            If Col.PositionOfField >= FirstColumn Then
                Col.PositionOfField += ColCount
                valuesAllColumns.Add(Col.ColumnId, Col.PositionOfField)
            End If
            For i As Integer = 0 To Columns.Length - 1
                If Columns(i) = Col.ColumnId Then
                    Col.PositionOfField = RowInPositions(Col.ColumnId)
                    valuesAllColumns.Add(Col.ColumnId, RowInPositions(Col.ColumnId))
                End If
            Next
        Next
        ' Only columns whose position changed are sent to the delegate.
        Call SetColumnPositions.Invoke(view, valuesAllColumns)
        ' Selects the inserted block as whole sheet columns, e.g. columns 3 to 5 for a block of
        ' width 3; row 0 only anchors the range.
        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(0, wbView.RangeSelection.Column, 0, wbView.RangeSelection.Column + ColCount - 1).EntireColumn
        Return True
    End Function

    ''' <summary>
    ''' Removes the selected columns from the layout by setting their position to 0, optionally
    ''' records them for a later paste, then renumbers the remaining columns without gaps from 1.
    ''' </summary>
    Public Shared Function ColumnsRemove(wbView As WorkbookView, VarCols As Dictionary(Of String, ColumnDefiner),
                                         cut As Boolean, SetColumnPositions As SetColumnPositionsSub,
                                         view As QDAPI.Estimate.View, ByRef ColumnsToPaste() As String, FillInfoOnPositionTables As FillInfoOnPositionTablesSub,
                                         VarInfoOnPosition As Generic.SortedList(Of Integer, VarInfo)) As Boolean
        Dim cDef As ColumnDefiner
        Dim area As SpreadsheetGear.IRange
        Dim ir As Integer = 0
        Dim allowed As Boolean
        Dim valuesAllColumns As New Dictionary(Of String, Integer)
        Dim ws As SpreadsheetGear.IWorksheet = wbView.RangeSelection.Worksheet
        Dim rngRange As SpreadsheetGear.IRange = ws.UsedRange
        ' When a display reference is set, only the part of the used range inside it is
        ' considered.
        If wbView.DisplayReference <> "" Then rngRange = rngRange.Intersect(ws.Cells(wbView.DisplayReference))
        Dim visibleAvailable As Boolean = False
        ' Refuses removal unless some unhidden column outside the selection remains; the scan
        ' starts at sheet column 1, so column 0 never counts as remaining.
        For i As Integer = 1 To rngRange.Column + rngRange.ColumnCount - 1
            If Not ws.Cells(0, i).EntireColumn.Hidden Then
                If i < wbView.RangeSelection.Column OrElse i > wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1 Then
                    visibleAvailable = True
                    Exit For
                End If
            End If
        Next
        If Not visibleAvailable Then
            Call MsgBox(My.Resources.CannotRemoveLastColumn, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Return False
        End If
        For ia As Integer = 0 To wbView.RangeSelection.AreaCount - 1
            area = wbView.RangeSelection.Areas.Item(ia)
            For i As Integer = area.Column To area.Column + area.ColumnCount - 1
                allowed = True
                If Not VarInfoOnPosition Is Nothing Then
                    ' In VarInfoOnPosition mode, sheet columns with no entry or with a Position
                    ' above 0 are skipped, so each definer is processed through one entry only.
                    If Not VarInfoOnPosition.ContainsKey(i) OrElse VarInfoOnPosition.Item(i).Position > 0 Then Continue For
                    cDef = VarCols(VarInfoOnPosition.Item(i).ColumnID)
                Else
                    cDef = Utility.ColDefOnPosition(VarCols, i)
                End If
                ' The definer is marked unplaced and written back before the renumbering so it
                ' drops out of the ordering below.
                cDef.PositionOfField = 0
                VarCols(cDef.ColumnId) = cDef
                valuesAllColumns.Add(cDef.ColumnId, 0)
                If cut Then
                    ' The array grows by one per removed column, so cut ids keep the order in
                    ' which they appeared in the selection.
                    ReDim Preserve ColumnsToPaste(ir)
                    ColumnsToPaste(ir) = cDef.ColumnId
                    ir += 1
                End If
            Next
        Next

        If Not allowed Then Return False

        ' The renumbering below reads VarInfoOnPosition, so this refresh callback runs first.
        If Not FillInfoOnPositionTables Is Nothing Then Call FillInfoOnPositionTables()

        If Not VarInfoOnPosition Is Nothing Then
            Dim ActPos As Integer = 1
            For i As Integer = 0 To VarInfoOnPosition.Count - 1
                ' The list is sorted by key, so once a key of 1000 or more is reached every later
                ' key is too and the loop ends.
                If VarInfoOnPosition.Keys.Item(i) >= 1000 Then Exit For
                cDef = VarCols.Item(VarInfoOnPosition.Values.Item(i).ColumnID)
                If VarInfoOnPosition.Values.Item(i).Position > 0 Then Continue For
                ' Positions advance by each column's width: columns of width 1 and 2 left after a
                ' removal become positions 1 and 2, and the next one gets 4.
                cDef.PositionOfField = ActPos
                valuesAllColumns.Add(cDef.ColumnId, ActPos)
                ActPos += cDef.NrOfPositions
            Next
        Else
            ' Without VarInfoOnPosition the placed columns are ordered by current position and
            ' renumbered 1, 2, 3 with a step of 1 regardless of width.
            Dim Cols = From c As ColumnDefiner In VarCols.Values Where c.PositionOfField > 0 Order By c.PositionOfField
            Dim ActPos As Integer = 1
            For i As Integer = 0 To Cols.Count - 1
                cDef = Cols.ElementAtOrDefault(i)
                cDef.PositionOfField = ActPos
                valuesAllColumns.Add(cDef.ColumnId, ActPos)
                ActPos += 1
            Next
        End If
        Call SetColumnPositions(view, valuesAllColumns)
        Return True
    End Function

    ''' <summary>
    ''' Pastes columns recorded by a cut through iECols.ColumnsInsert, which works on the current
    ''' selection.
    ''' </summary>
    Public Shared Sub ColumnsPaste(wbView As WorkbookView, VarCols As Dictionary(Of String, ColumnDefiner),
                                   ByRef ColumnsToPaste() As String, SetColumnPositions As SetColumnPositionsSub,
                                   view As QDAPI.Estimate.View, iECols As IEditColumns)
        ' A multi-area selection gives no single insertion point, so the paste is refused with a
        ' warning.
        If wbView.RangeSelection.AreaCount > 1 Then
            Call MsgBox(My.Resources.Minutes_Msg_PasteColumnsOnSingleColumn, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Exit Sub
        End If
        If Not ColumnsToPaste Is Nothing AndAlso ColumnsToPaste.Length > 0 Then
            iECols.ColumnsInsert(ColumnsToPaste)
            ' Cleared through ByRef so the same cut cannot be pasted twice.
            ColumnsToPaste = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Swaps the selected column with its left neighbour by exchanging their positions, taking the
    ''' widths of both into account.
    ''' </summary>
    Public Shared Function ColumnsLeft(wbView As WorkbookView, VarCols As Dictionary(Of String, ColumnDefiner),
                                       SetColumnPositions As SetColumnPositionsSub, view As QDAPI.Estimate.View,
                                       FirstVisibleColumn As Integer, VarInfoOnPosition As Generic.SortedList(Of Integer, VarInfo)) As Boolean
        Dim cDef As ColumnDefiner
        Dim cDefPrev As ColumnDefiner

        ' Multi-column selections are accepted only in VarInfoOnPosition mode, where they must
        ' then match one column's full width.
        If wbView.RangeSelection.AreaCount > 1 OrElse (wbView.RangeSelection.ColumnCount > 1 AndAlso VarInfoOnPosition Is Nothing) Then
            Call MsgBox(My.Resources.Minutes_Msg_MoveColumnsOnSingleColumn, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Return False
        ElseIf wbView.RangeSelection.Column = FirstVisibleColumn Then
            Call MsgBox(My.Resources.Minutes_Msg_FirstColumnNotToLeft, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Return False
        Else
            If VarInfoOnPosition Is Nothing Then
                cDef = Utility.ColDefOnPosition(VarCols, wbView.RangeSelection.Column)
                cDefPrev = Utility.ColDefOnPosition(VarCols, wbView.RangeSelection.Column - 1)
            Else
                cDef = VarCols(VarInfoOnPosition.Item(wbView.RangeSelection.Column).ColumnID)
                ' Without an entry for the sheet column to the left there is no neighbour to swap
                ' with, so a warning is shown.
                If Not VarInfoOnPosition.ContainsKey(wbView.RangeSelection.Column - 1) Then
                    Call MsgBox(My.Resources.BugHexIndices, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    Return False
                End If
                cDefPrev = VarCols(VarInfoOnPosition.Item(wbView.RangeSelection.Column - 1).ColumnID)
                If wbView.RangeSelection.ColumnCount > 0 Then
                    If wbView.RangeSelection.Column <> cDef.PositionOfField OrElse wbView.RangeSelection.ColumnCount <> cDef.NrOfPositions Then
                        Call MsgBox(My.Resources.Minutes_Msg_MoveColumnsOnSingleColumn, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Return False
                    End If
                End If
            End If
            Dim valuesAllColumns As New Dictionary(Of String, Integer)
            ' Example: neighbour at 4 with width 2 and selected column at 6 with width 1; the
            ' selected column moves to 6 - 2 = 4 and the neighbour to 4 + 1 = 5.
            valuesAllColumns.Add(cDef.ColumnId, cDef.PositionOfField - cDefPrev.NrOfPositions)
            valuesAllColumns.Add(cDefPrev.ColumnId, cDefPrev.PositionOfField + cDef.NrOfPositions)
            Call SetColumnPositions.Invoke(view, valuesAllColumns)
            ' Moves the selection to the column's new start in row 1, so repeated calls keep
            ' moving the same column.
            wbView.RangeSelection = wbView.ActiveWorksheet.Cells(1, wbView.RangeSelection.Column - cDefPrev.NrOfPositions)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Mirror of ColumnsLeft that swaps the selected column with its right neighbour.
    ''' </summary>
    Public Shared Function ColumnsRight(wbView As WorkbookView, VarCols As Dictionary(Of String, ColumnDefiner),
                                         SetColumnPositions As SetColumnPositionsSub, view As QDAPI.Estimate.View, VarInfoOnPosition As Generic.SortedList(Of Integer, VarInfo)) As Boolean
        ' Starts as an empty definer, so when no neighbour is found its ColumnId stays empty and
        ' the check below rejects the move.
        Dim cDefNext As New ColumnDefiner
        Dim cDef As New ColumnDefiner
        If wbView.RangeSelection.AreaCount > 1 OrElse (wbView.RangeSelection.ColumnCount > 1 AndAlso VarInfoOnPosition Is Nothing) Then
            Call MsgBox(My.Resources.Minutes_Msg_MoveColumnsOnSingleColumn, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Return False
        Else
            If VarInfoOnPosition Is Nothing Then
                cDefNext = Utility.ColDefOnPosition(VarCols, wbView.RangeSelection.Column + 1)
                cDef = Utility.ColDefOnPosition(VarCols, wbView.RangeSelection.Column)
            Else
                cDef = VarCols(VarInfoOnPosition.Item(wbView.RangeSelection.Column).ColumnID)
                ' The right neighbour starts just past the selected column's full width.
                If VarInfoOnPosition.ContainsKey(wbView.RangeSelection.Column + cDef.NrOfPositions) Then cDefNext = VarCols(VarInfoOnPosition.Item(wbView.RangeSelection.Column + cDef.NrOfPositions).ColumnID)
                If wbView.RangeSelection.ColumnCount > 0 Then
                    If wbView.RangeSelection.Column <> cDef.PositionOfField OrElse wbView.RangeSelection.ColumnCount <> cDef.NrOfPositions Then
                        Call MsgBox(My.Resources.Minutes_Msg_MoveColumnsOnSingleColumn, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Return False
                    End If
                End If
            End If
            ' The move is refused when there is no neighbour or when the neighbour is the RowID
            ' column.
            If String.IsNullOrEmpty(cDefNext.ColumnId) OrElse cDefNext.ColumnId = "RowID" Then
                Call MsgBox(My.Resources.Minutes_Msg_LastColumnNotToRight, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                Return False
            Else
                Dim valuesAllColumns As New Dictionary(Of String, Integer)
                ' Example: selected column at 4 with width 1 and neighbour at 5 with width 2; the
                ' selected column moves to 4 + 2 = 6 and the neighbour to 5 - 1 = 4.
                valuesAllColumns.Add(cDef.ColumnId, cDef.PositionOfField + cDefNext.NrOfPositions)
                valuesAllColumns.Add(cDefNext.ColumnId, cDefNext.PositionOfField - cDef.NrOfPositions)
                Call SetColumnPositions.Invoke(view, valuesAllColumns)
                wbView.RangeSelection = wbView.ActiveWorksheet.Cells(1, wbView.RangeSelection.Column + cDefNext.NrOfPositions)
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Opens the width dialog preset with the common width of all selected columns, limited to 1 to
    ''' 255, and returns the closed form so the caller can read the chosen values.
    ''' </summary>
    Public Shared Function ColumnWidth(wbView As WorkbookView, Optional showDragOption As Boolean = True) As frmColumnWidth
        Dim Width As UShort = CUShort(wbView.RangeSelection.ColumnWidth)
        For Each area As SpreadsheetGear.IRange In wbView.RangeSelection.Areas
            For iColumn As Integer = area.Column To area.Column + area.ColumnCount - 1
                Dim ColW As UShort = CUShort(wbView.ActiveWorksheet.Cells(0, iColumn).ColumnWidth)
                ' Any column whose width differs from the first sets the preset to 0, so a mixed
                ' selection of widths 10 and 12 opens the dialog with 0.
                If Width <> ColW Then Width = 0
            Next
        Next
        Dim wForm As New frmColumnWidth(showDragOption, Width, 1, 255)
        wForm.ColumnWidth = Width
        Call wForm.ShowDialog()
        Return wForm
    End Function

    ''' <summary>
    ''' Asks for confirmation and resets the view's column definitions to default only when the user
    ''' answers Yes.
    ''' </summary>
    Public Shared Function ColumnsDefaultFormat(SetColumnDefinitionToDefault As SetColumnDefinitionToDefaultSub, view As QDAPI.Estimate.View) As Boolean
        If MsgBox(My.Resources.Minutes_Msg_DefaultColumns, MsgBoxStyle.YesNo + MsgBoxStyle.Question, My.Resources.General_Confirmation, MsgBoxResult.Yes) = MsgBoxResult.No Then
            Return False
        End If

        Call SetColumnDefinitionToDefault.Invoke(view)
        Return True
    End Function

    ''' <summary>
    ''' Applies default titles for the languages picked in the dialog, overwriting current names;
    ''' returns False on cancel or when no language is picked.
    ''' </summary>
    Public Shared Function ColumnsDefaultTitles(UpdateShownNames As UpdateShownNamesSub) As Boolean
        Dim frmD As New frmDefaultColumnTitles
        ' And does not short-circuit, so Languages.Count is read even when the dialog was not
        ' confirmed.
        If frmD.ShowDialog() = System.Windows.Forms.DialogResult.OK And frmD.Languages.Count > 0 Then
            Call UpdateShownNames.Invoke(frmD.Languages, True)
            Call frmD.Dispose()
            Return True
        End If
        Call frmD.Dispose()
        Return False
    End Function

    ''' <summary>
    ''' Copies the sheet widths of changed columns into their definers and stores each one without
    ''' recreating the view.
    ''' </summary>
    Public Shared Sub ColumnsWidthStore(wbView As WorkbookView, VarCols As Dictionary(Of String, ColumnDefiner), SetColumnDefinition As SetColumnDefinitionSub, view As QDAPI.Estimate.View, rangeChanged As SpreadsheetGear.IRange, VarInfoOnPosition As Generic.SortedList(Of Integer, VarInfo))
        Dim colName As New List(Of String)
        For Each area As SpreadsheetGear.IRange In rangeChanged.Areas
            For iColumn As Integer = area.Column To area.Column + area.ColumnCount - 1
                Dim Col As ColumnDefiner = Nothing
                If Not VarInfoOnPosition Is Nothing Then
                    Col = VarCols(VarInfoOnPosition.Item(iColumn).ColumnID)
                Else
                    Col = Utility.ColDefOnPosition(VarCols, iColumn)
                End If
                ' A multi-position column covers several sheet columns; only the first one met
                ' stores its width, so the definer is stored once per call.
                If Not colName.Contains(Col.ColumnId) Then
                    colName.Add(Col.ColumnId)
                    Dim Width As Double = wbView.ActiveWorksheet.Cells(0, iColumn).ColumnWidth
                    ' CInt rounds the sheet width, so 12.5 is stored as 12 and 13.5 as 14.
                    Col.Width = CInt(Width)
                    VarCols(Col.ColumnId) = Col
                    Call SetColumnDefinition.Invoke(view, Col, False)
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Applies the chosen cell formats to the definers of the selected columns and stores each one
    ''' without recreating the view.
    ''' </summary>
    Public Shared Sub FormatCellsStore(wbView As WorkbookView, VarCols As Dictionary(Of String, ColumnDefiner), SetColumnDefinition As SetColumnDefinitionSub, view As QDAPI.Estimate.View, FormatCellsData As FormatCellsData, VarInfoOnPosition As Generic.SortedList(Of Integer, VarInfo))
        For ia As Integer = 0 To wbView.RangeSelection.AreaCount - 1
            Dim area As SpreadsheetGear.IRange = wbView.RangeSelection.Areas.Item(ia)
            For iColumn As Integer = area.Column To area.Column + area.ColumnCount - 1
                Dim Col As ColumnDefiner
                If Not VarInfoOnPosition Is Nothing Then
                    ' As in ColumnsRemove, entries with a Position above 0 are skipped so each
                    ' definer is formatted once.
                    If Not VarInfoOnPosition.ContainsKey(iColumn) OrElse VarInfoOnPosition.Item(iColumn).Position > 0 Then Continue For
                    Col = VarCols(VarInfoOnPosition.Item(iColumn).ColumnID)
                Else
                    Col = Utility.ColDefOnPosition(VarCols, iColumn)
                End If

                With FormatCellsData
                    ' Each property changes only when the dialog set it; -3 for numeric fields and
                    ' an empty string for text mean left unchanged. The number format is converted
                    ' against the column's FieldFormat before storing.
                    If .Numberformat <> "" Then Col.NumberFormat = clGlobalization.FormatNumberToUS(Col.FieldFormat, .Numberformat)
                    If .HorizontalAlignment <> -3 Then Col.HAlign = .HorizontalAlignment
                    If .VerticalAlignment <> -3 Then Col.VAlign = .VerticalAlignment
                    ' In VB CInt(True) is -1, so WrapText 0 stores DoNotWordWrap = -1 and any
                    ' other non -3 value stores 0.
                    If .WrapText <> -3 Then Col.DoNotWordWrap = CInt(Not CBool(.WrapText))
                    If .FontName <> "" Then Col.FontName = .FontName
                    If .FontSize <> -3 Then Col.FontSize = CInt(.FontSize)
                    If .FontColor <> Nothing Then Col.ForeColor = CType(.FontColor, System.Drawing.Color)
                    If .BackColor <> Nothing Then Col.BackColor = CType(.BackColor, System.Drawing.Color)
                End With
                VarCols(Col.ColumnId) = Col
                Call SetColumnDefinition.Invoke(view, Col, False)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Only multi-area selections are rejected, with a warning; a single area of any width is
    ''' accepted.
    ''' </summary>
    Public Shared Function CheckIsColumnsInsertAllowed(rng As IRange) As Boolean
        If rng.AreaCount > 1 Then
            Call MsgBox(My.Resources.Minutes_Msg_InsertColumnsOnSingleColumn, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Return False
        End If


        Return True
    End Function
End Class
