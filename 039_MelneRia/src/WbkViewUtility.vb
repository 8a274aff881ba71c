' Formats the header and data columns of a SpreadsheetGear worksheet that shows minutes, and
' checks values entered into those columns. MergeHeaderFields merges runs of equal header cells,
' hides the hidden columns of collapsed groups and draws minus or plus marks as line shapes named
' "Outline"; it deletes those shapes at the start of each call, so repeated calls do not stack
' them. The Adapt methods apply fixed or ColumnDefiner-driven fonts, colors, borders and widths.
' CheckColumnValue converts and validates one value and shows a message box when it rejects it.
' GetFormatCellsDialog picks format categories from the column types the selection covers.
Imports SpreadsheetGear.Windows.Forms
Imports system.windows.forms
Imports SpreadsheetGear
Imports System.Math

Imports QDAPI.Common 'avoiding to qualify every use of MessageInfo, etc.
Imports Ixdaza.CommonApi
Imports QDAPI
Imports MelneRia.FormatCells

Imports LorsaTro.Common.CommonUtility

Public Class WbkViewUtility
    ''' <summary>
    ''' Linear scan that is True as soon as any group starts at col; MergeHeaderFields uses it to
    ''' decide whether a merged run belongs to a collapsed group.
    ''' </summary>
    Public Shared Function CollapsedListContainsFirstCol(ByVal CollapsedList As List(Of CollapsedColInfo), ByVal col As Integer) As Boolean
        For Each cci In CollapsedList
            If cci.FirstCol = col Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' True when col is the first visible column of any group; groups with an empty VisibleCols
    ''' list are skipped, so indexing element 0 is guarded here. A match means the group is
    ''' collapsed, so its mark gets a vertical bar and becomes a plus.
    ''' </summary>
    Public Shared Function CollapsedListContainsVisibleCol(ByVal CollapsedList As List(Of CollapsedColInfo), ByVal col As Integer) As Boolean
        For Each cci In CollapsedList
            If cci.VisibleCols.Count > 0 AndAlso cci.VisibleCols(0) = col Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' firstCol and maxCol are inclusive bounds of the header cells to scan. When a collapsed group
    ''' is matched, its VisibleCols must hold at least one index, because that first entry is read
    ''' without a count check.
    ''' </summary>
    Public Shared Sub MergeHeaderFields(wbView As WorkbookView, wsheet As IWorksheet, headerRow As Integer, firstCol As Integer, maxCol As Integer, _
    Optional CollapsedColumns As List(Of CollapsedColInfo) = Nothing, Optional ColumnsWithoutMinus As List(Of Integer) = Nothing, Optional ShowOutlineInColumns As Boolean = True)
        ' The current selection is saved so it can be restored at the end, after the merges and
        ' hides.
        Dim oldSel As IRange = Nothing
        If wbView IsNot Nothing Then
            oldSel = wbView.RangeSelection
        End If
        ' Marks left by a previous call are removed first, because new ones are added below under
        ' the same shape name.
        For Each shp As Shapes.IShape In wsheet.Shapes
            If shp.Name = "Outline" Then
                shp.Delete()
            End If
        Next
        Dim hiddenFirstColumns As New List(Of Integer)

        Dim c As Integer
        ' Each pass finds a run of equal header formulas starting at firstCol. If the For loop
        ' finishes without Exit For, c ends at maxCol, so the run reaches the last column.
        ' Example: formulas A, A, B in columns 0 to 2 exit with c = 1, so columns 0 and 1 form the
        ' run and the next pass starts at 2.
        While firstCol < maxCol
            For c = firstCol To maxCol - 1
                If wsheet.Cells(headerRow, firstCol).Formula <> wsheet.Cells(headerRow, c + 1).Formula Then
                    Exit For
                End If
            Next
            ' Runs of a single column (c = firstCol) are not merged; firstCol still advances
            ' below.
            If c > firstCol Then
                Dim realFirstCol As Integer = -1
                Dim realLastCol As Integer = -1
                ' realLastCol is only set by a second visible column, so both being set means the
                ' run shows at least two columns. Otherwise the whole run is merged.
                For cCol = firstCol To c
                    If Not wsheet.Cells(0, cCol).EntireColumn.Hidden Then
                        If realFirstCol = -1 Then
                            realFirstCol = cCol
                        Else
                            realLastCol = cCol
                        End If
                    End If
                Next
                If realFirstCol <> -1 AndAlso realLastCol <> -1 Then
                    ' Columns listed in ColumnsWithoutMinus get a plain merge of the whole run and
                    ' no outline mark.
                    If ColumnsWithoutMinus Is Nothing OrElse Not ColumnsWithoutMinus.Contains(realFirstCol) Then
                        If CollapsedColumns IsNot Nothing AndAlso CollapsedListContainsFirstCol(CollapsedColumns, realFirstCol) Then
                            For Each cci In CollapsedColumns
                                If cci.FirstCol = realFirstCol Then
                                    ' The group's first visible column is where the mark will be
                                    ' drawn. Every column of the run outside VisibleCols loses its
                                    ' header text and is hidden, so only the visible part is
                                    ' merged.
                                    hiddenFirstColumns.Add(cci.VisibleCols(0))
                                    For cCol = realFirstCol To c
                                        If Not cci.VisibleCols.Contains(cCol) Then
                                            wsheet.Cells(headerRow, cCol).Formula = ""
                                            wsheet.Cells(0, cCol).EntireColumn.Hidden = True
                                        End If
                                    Next
                                    If cci.VisibleCols.Count > 1 Then
                                        SafeMergeRange(wsheet.Cells(headerRow, cci.VisibleCols(0), headerRow, cci.VisibleCols(cci.VisibleCols.Count - 1)))
                                    End If
                                End If
                            Next
                        Else
                            ' An ungrouped run is merged over its visible span and still gets a
                            ' mark. The mark stays a minus because this column is not the first
                            ' visible column of a collapsed group.
                            hiddenFirstColumns.Add(realFirstCol)
                            SafeMergeRange(wsheet.Cells(headerRow, realFirstCol, headerRow, realLastCol))
                        End If
                    Else
                        SafeMergeRange(wsheet.Cells(headerRow, firstCol, headerRow, c))
                    End If
                Else
                    SafeMergeRange(wsheet.Cells(headerRow, firstCol, headerRow, c))
                End If
            End If
            firstCol = c + 1
        End While
        ' The row height is fitted after merging and before the marks are placed, since their
        ' position and size come from the row's point coordinates.
        wsheet.Cells(headerRow, 0).EntireRow.AutoFit()

        'add the little outlines
        If CollapsedColumns IsNot Nothing Then
            If ShowOutlineInColumns Then
                For Each col In hiddenFirstColumns
                    With wsheet
                        Dim c0 As Double = .WindowInfo.ColumnToPoints(col)
                        Dim y0 As Double = .WindowInfo.RowToPoints(headerRow)
                        Dim y1 As Double = .WindowInfo.RowToPoints(headerRow + 1)
                        ' The mark size is half the row height, capped at 8 points, then halved,
                        ' rounded by RoundNumber and doubled so it is an even number. Example: a
                        ' 20-point row gives 10, then 8, then 4, then 8. The minus then runs from
                        ' 3 points right of the column's left edge to 11 points, at the row's
                        ' vertical middle.
                        Dim yDiff As Double = (y1 - y0) / 2
                        yDiff = Min(yDiff, 8)
                        yDiff /= 2
                        yDiff = RoundNumber(yDiff, 0)
                        yDiff *= 2
                        Dim x0 As Double = c0 + yDiff / 2 - 1
                        Dim x1 As Double = x0 + yDiff
                        Dim ym As Double = (y0 + y1) / 2

                        Dim outlinesmall = .Shapes.AddLine(x0, ym, x1, ym)
                        outlinesmall.Name = "Outline"
                        outlinesmall.Line.Weight = 2

                        If CollapsedListContainsVisibleCol(CollapsedColumns, col) Then
                            ' A vertical line of the same length through the centre of the
                            ' horizontal one turns the minus into a plus.
                            Dim outlinelarge = .Shapes.AddLine((x0 + x1) / 2, ym - yDiff / 2, (x0 + x1) / 2, ym + yDiff / 2)
                            outlinelarge.Name = "Outline"
                            outlinelarge.Line.Weight = 2
                        End If

                    End With
                Next
            End If
        End If

        If wbView IsNot Nothing Then
            wbView.RangeSelection = oldSel
        End If
    End Sub

    ''' <summary>
    ''' Header rows firstHeaderRow to lastHeaderRow, columns 0 to lastCol, get a fixed font and are
    ''' centered, wrapped, locked and cleared of validation. The first row is filled light gray and
    ''' the last light steel blue, so if both rows are the same row the blue fill wins because it is
    ''' set later.
    ''' </summary>
    Public Shared Sub AdaptMinutesHeader(ByVal wsheet As IWorksheet, ByVal firstHeaderRow As Integer, ByVal lastHeaderRow As Integer, ByVal lastCol As Integer)

        wsheet.Cells(firstHeaderRow, 0, lastHeaderRow, lastCol).Font.Name = "Calibri"
        wsheet.Cells(firstHeaderRow, 0, lastHeaderRow, lastCol).Font.Size = 11
        wsheet.Cells(firstHeaderRow, 0, firstHeaderRow, lastCol).Interior.Color = Colors.LightGray
        wsheet.Cells(lastHeaderRow, 0, lastHeaderRow, lastCol).Interior.Color = Colors.LightSteelBlue

        wsheet.Cells(firstHeaderRow, 0, firstHeaderRow, lastCol).Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.Continuous
        wsheet.Cells(firstHeaderRow, 0, firstHeaderRow, lastCol).Borders(BordersIndex.EdgeTop).Color = Colors.Black
        wsheet.Cells(lastHeaderRow, 0, lastHeaderRow, lastCol).Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.Continuous
        wsheet.Cells(lastHeaderRow, 0, lastHeaderRow, lastCol).Borders(BordersIndex.EdgeTop).Color = Colors.Black
        wsheet.Cells(lastHeaderRow, 0, lastHeaderRow, lastCol).Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Continuous
        wsheet.Cells(lastHeaderRow, 0, lastHeaderRow, lastCol).Borders(BordersIndex.EdgeBottom).Color = Colors.Black

        wsheet.Cells(firstHeaderRow, 0, lastHeaderRow, lastCol).HorizontalAlignment = HAlign.Center
        wsheet.Cells(firstHeaderRow, 0, lastHeaderRow, lastCol).VerticalAlignment = VAlign.Center
        wsheet.Cells(firstHeaderRow, 0, lastHeaderRow, lastCol).Locked = True
        wsheet.Cells(firstHeaderRow, 0, lastHeaderRow, lastCol).Validation.Delete()
        wsheet.Cells(firstHeaderRow, 0, lastHeaderRow, lastCol).WrapText = True
    End Sub

    ''' <summary>
    ''' Each column from firstColumn to lastColumn, inclusive, is shown, given the fill of cell
    ''' (0,0), black horizontal inner lines, width 4 and centered text. With the defaults only
    ''' column 0 is changed.
    ''' </summary>
    Public Shared Sub AdaptSelectionColumn(ByVal wsheet As IWorksheet, Optional ByVal firstColumn As Integer=0, Optional ByVal lastColumn As Integer=0, Optional clearContents As Boolean = True)
        For col As Integer = firstColumn To lastColumn
            With wsheet.Cells(0, col).EntireColumn
                .Hidden = False
                .Interior.Color = wsheet.Cells(0, 0).Interior.Color
                .Cells.Borders(BordersIndex.InsideHorizontal).LineStyle = LineStyle.Continuous
                .Cells.Borders(BordersIndex.InsideHorizontal).Color = Colors.Black
                .ColumnWidth = 4
                .HorizontalAlignment = HAlign.Center
                If clearContents Then .ClearContents()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Works on the entire columns of rng, not just its cells. All borders are cleared first, then
    ''' the vertical inner lines are always added back, and the horizontal ones only when
    ''' MinutesGridlines is set. Contents and validation are removed as well.
    ''' </summary>
    Public Shared Sub AdaptMinutesRows(rng As IRange, MinutesGridlines As Boolean, MinutesFontName As String, MinutesFontSize As Integer)

        With rng.EntireColumn
            .Font.Name = MinutesFontName
            .Font.Size = MinutesFontSize
            .Font.Bold = False
            .Font.Italic = False
            .Font.Strikethrough = False
            .Font.Underline = UnderlineStyle.None
            .Borders.LineStyle = LineStyle.None
            .Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.Continuous
            If MinutesGridlines Then
                .Borders(BordersIndex.InsideHorizontal).LineStyle = LineStyle.Continuous
                .Borders(BordersIndex.InsideHorizontal).Color = Colors.LightGray
            Else
                .Borders(BordersIndex.InsideHorizontal).LineStyle = LineStyle.None
            End If
            .Interior.Color = Colors.White
            .ClearContents()
            .Validation.Delete()
        End With
    End Sub

    Public Shared Sub AdaptMinutesColumn(rng As IRange, colDef As ColumnDefiner)
        With rng
            .ColumnWidth = colDef.Width
            .WrapText = Not colDef.DoNotWordWrap
            .HorizontalAlignment = colDef.HAlign
            .VerticalAlignment = colDef.VAlign
            .NumberFormat = FormatNumberToGlobal(colDef.FieldFormat, colDef.NumberFormat)
            ' A white back color is mapped to a transparent fill instead of a white one; any other
            ' color is converted to a SpreadsheetGear color.
            If colDef.BackColor = System.Drawing.Color.White Then
                .Interior.Color = SpreadsheetGear.Colors.Transparent
            Else
                .Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(colDef.BackColor)
            End If
            .Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(colDef.ForeColor)
        End With
    End Sub


    ''' <summary>
    ''' checks a given value before it is stored to the minutes
    ''' </summary>
    ''' <param name="value">can be changed if date value is converted</param>
    ''' <returns>True, if the value is OK</returns>
    Public Shared Function CheckColumnValue(colDef As ColumnDefiner, ByRef value As Object, checkDataType As Boolean) As Boolean
        Dim MsgInfo As New MessageInfo
        Dim NotOK As String = ""
        ' Non-empty values are type-checked only when checkDataType is set, then passed through
        ' FitInField. Empty or Nothing values are replaced by defaults in the Else branch and
        ' always accepted.
        If Not String.IsNullOrEmpty(value) Then
            If checkDataType Then
                If colDef.FieldFormat = FieldFormat.FieldFormatDate Then    'value must be date format
                    Try
                        ' A Double is read as an Excel serial date before CDate. Any failed
                        ' conversion shows the date warning and rejects the value.
                        If TypeOf value Is Double Then value = FromExcelDate(value)
                        'variable value is changed by reference; i.e. numeric values of dates are converted to date formats here.
                        value = CDate(value)
                    Catch ex As Exception
                        MsgBox(My.Resources.EnteredValueIsNotValidDate, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                        Return False 'bad date
                    End Try
                ElseIf (colDef.FieldFormat = FieldFormat.FieldFormatInteger _
                    Or colDef.FieldFormat = FieldFormat.FieldFormatDecimal) _
                    AndAlso Not IsNumeric(value) Then 'to force besser if numerical
                    MsgBox(String.Format(My.Resources.Minutes_Msg_MustBeNumeric, colDef.ShownName("")), MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    Return False
                End If
            End If
            'the message info here controlls a single text for which no translation has ever been needed. Therefore, no change is done here
            value = FitInField(value, If(colDef.ColumnId = "QUANTITY_FACTOR", colDef.ColumnId, colDef.HardColumnName), NotOK, MsgInfo)
            If NotOK = "" Then
                Return True
            End If
            Select Case MsgInfo.MessageIdx
                Case MessageIndex.ValueEmpty
                    MsgBox(NotOK, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    Return False
                Case MessageIndex.ValueNotNumeric
                    MsgBox(String.Format(My.Resources.Minutes_Msg_MustBeNumeric, colDef.ShownName("")), MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    Return False
                Case MessageIndex.ValueNotExactly
                    MsgBox(String.Format(My.Resources.Minutes_Msg_MustBeFixedLength, colDef.ShownName(""), CInt(MsgInfo.param1)), MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    Return False
                Case MessageIndex.ValueRangeExceeded
                    MsgBox(String.Format(My.Resources.Minutes_Msg_MustBeInRange, colDef.ShownName(""), MsgInfo.param1, MsgInfo.param2), MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    Return False
                ' A truncation only warns. Control leaves the Select and reaches the final Return
                ' True, so the shortened value from FitInField is accepted.
                Case MessageIndex.ValueTruncated
                    MsgBox(String.Format(My.Resources.Minutes_IsTruncated, colDef.ShownName(""), MsgInfo.param1), MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                Case MessageIndex.InvalidFileName
                    MsgBox(My.Resources.InvalidFileName, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    Return False
                Case Else
                    MsgBox(NotOK, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    Return False
            End Select
        Else
            Select Case colDef.HardColumnName
                ' For these three kind columns, Nothing becomes an empty string and an empty
                ' string stays as it is. No default value is applied.
                Case "MaterialKindID", "TimeKindID", "PlannerKindID"
                    If value Is Nothing Then
                        value = ""
                    End If
                Case Else
                    Select Case colDef.FieldFormat
                        Case FieldFormat.FieldFormatDecimal, FieldFormat.FieldFormatInteger
                            value = colDef.DefaultValue
                        ' For these formats, Nothing takes the column default, but an empty string
                        ' stays empty. Formats not listed leave the value unchanged.
                        Case FieldFormat.FieldFormatBool, FieldFormat.FieldFormatCombo, FieldFormat.FieldFormatText
                            If value Is Nothing Then
                                value = colDef.DefaultValue
                            Else
                                value = ""
                            End If
                        Case FieldFormat.FieldFormatDate
                            value = colDef.DefaultValue
                    End Select
            End Select
        End If
        Return True
    End Function

    Public Shared Function GetFormatCellsDialog(ByVal rng As IRange, varCols As Dictionary(Of String, ColumnDefiner), lastCategory As CategoryFlags, editEnabled As Boolean) As FormatCellsDialog
        ' Only selections that lie entirely in date columns get the date formats, and only
        ' selections without any date column get number formats. A mixed selection gets alignment
        ' only.
        Select Case CheckIfDateColumns(rng, varCols)
            Case "DateAllowed"
                Return New FormatCellsDialog(rng, CategoryFlags.Alignment Or CategoryFlags.DateFormats, lastCategory)
            Case "Allowed"      'number and others
                Return New FormatCellsDialog(rng, CategoryFlags.Number Or CategoryFlags.Alignment, lastCategory)
            Case "NotAllowed"   'dates mixed with other columns
                Return New FormatCellsDialog(rng, CategoryFlags.Alignment, lastCategory)
            Case Else           'varieties with dates or other options not allowed are responsibility of the caller
                Return New FormatCellsDialog(rng, CategoryFlags.Alignment, lastCategory)
        End Select
    End Function

    ''' <summary>
    ''' Every column of every area in a multi-area selection is checked. A column whose definition
    ''' has no ColumnId counts as non-date. Example: a date column plus a text column give
    ''' "NotAllowed", while a selection without date columns gives "Allowed".
    ''' </summary>
    Private Shared Function CheckIfDateColumns(ByVal rng As IRange, varCols As Dictionary(Of String, ColumnDefiner)) As String
        Dim allowDates As Boolean = False
        Dim forbidDates As Boolean = False

        For Each area As IRange In rng.Areas
            For col As Integer = area.Column To area.Column + area.ColumnCount - 1
                Dim colDef As ColumnDefiner = Utility.ColDefOnPosition(varCols, col)
                If Not String.IsNullOrEmpty(colDef.ColumnId) Then
                    If colDef.FieldFormat = FieldFormat.FieldFormatDate Then
                        allowDates = True
                    Else
                        forbidDates = True
                    End If
                Else
                    forbidDates = True
                End If
            Next
        Next
        If allowDates And Not forbidDates Then
            Return "DateAllowed"
        ElseIf allowDates And forbidDates Then
            Return "NotAllowed"
        Else
            Return "Allowed"
        End If
    End Function

    ''' <summary>
    ''' Describes one collapsible column group. FirstCol is matched against the first visible column
    ''' of a merged header run, and VisibleCols lists the columns that stay shown while it is
    ''' collapsed, with its first entry carrying the outline mark.
    ''' </summary>
    Public Structure CollapsedColInfo
        Public FirstCol As Integer
        Public LastCol As Integer
        Public VisibleCols As List(Of Integer)
    End Structure
End Class
