Imports SpreadsheetGear
Imports Ixdaza.CommonApi.BlobManagement

Namespace Quick_Devis.NET
Partial Public Class clBoq

#Region "Edit contexts of the WBS fields"
    ''' <summary>A WBS field is edited on the first line of a branch (WbsField.EditContext).</summary>
    Private Const contextEstimate1StLine As Integer = Ixdaza.CommonApi.WbsFieldAllowedContext.Branches
    ''' <summary>A WBS field is edited on the minutes (tasks).</summary>
    Private Const contextMinute As Integer = Ixdaza.CommonApi.WbsFieldAllowedContext.Minutes
    ''' <summary>A WBS field is edited on the second line of a branch, in small font (progress).</summary>
    Private Const contextProgress2ndLine As Integer = Ixdaza.CommonApi.WbsFieldAllowedContext.Totals
    ''' <summary>The context GetContextOfCol gives a column whose header names no column of the BoQ.</summary>
    Private Const contextNonBoq As QDAPI.Common.Context = QDAPI.Common.Context.RangeInWBS
#End Region

#Region "Memo of a WBS item"
    ''' <summary>
    ''' The memo of a WBS item (BoQDataMemo): one row per row of the item in the expanded sheet,
    ''' from FirstRow to LastRow (LastRow below FirstRow: the rows of the task of FirstRow, as
    ''' condensed column 227 counts them), with the texts of its item, quantity, description and
    ''' unit columns and the format of its cell in Column. NewText is the text being entered in
    ''' Column on the first row (NewFormula, when given, the formula of an entered quantity);
    ''' Description receives the description of the item: that of its first row, as the condensed sheet shows it.
    ''' </summary>
    Friend Function GetBytes2Write2BoqMemo(FirstRow As Integer, LastRow As Integer, Column As Integer,
                                           Optional NewText As String = "", Optional NewFormula As String = "",
                                           Optional ByRef Description As String = "") As Byte()
        If LastRow < FirstRow Then
            LastRow = FirstRow
            If IsNumeric(ExpandedWorksheet.Cells(FirstRow, 5).Value) Then
                Dim RowInCondensed As Integer = CInt(ExpandedWorksheet.Cells(FirstRow, 5).Value) - 1
                If RowInCondensed >= 0 AndAlso CondensedValues(RowInCondensed, 227) IsNot Nothing AndAlso CondensedValues(RowInCondensed, 227).Number > 1 Then
                    LastRow = FirstRow + CInt(CondensedValues(RowInCondensed, 227).Number) - 1
                End If
            End If
        End If

        Dim Image As New BoQTaskImage
        Image.SetSize(LastRow - FirstRow + 1)
        For Row As Integer = FirstRow To LastRow
            Dim MemoRow As BoQTaskImage = Image.BoQTaskBuffer(Row - FirstRow)
            MemoRow.Item = ExpandedWorksheet.Cells(Row, ColumnItem).Text
            MemoRow.Quantity = ExpandedWorksheet.Cells(Row, ColumnQty).Formula
            MemoRow.Description = ExpandedWorksheet.Cells(Row, ColumnDesc).Text
            MemoRow.Unit = ExpandedWorksheet.Cells(Row, ColumnUnit).Text
            Dim Cell As IRange = ExpandedWorksheet.Cells(Row, Column)
            MemoRow.BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(Cell.Interior.Color)
            MemoRow.ForeColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(Cell.Font.Color)
            MemoRow.Halign = CType(Cell.HorizontalAlignment, Ixdaza.CommonApi.ColumnHalign)
            MemoRow.Valign = CType(Cell.VerticalAlignment, Ixdaza.CommonApi.ColumnValign)
            MemoRow.Orientation = Cell.Orientation
            MemoRow.WrapText = Cell.WrapText
            MemoRow.FontBold = Cell.Font.Bold
            MemoRow.FontItalic = Cell.Font.Italic
            MemoRow.FontStrikeThrough = Cell.Font.Strikethrough
            MemoRow.FontUnderlined = Cell.Font.Underline <> UnderlineStyle.None
            MemoRow.FontName = Cell.Font.Name
            MemoRow.FontSize = CInt(Cell.Font.Size)
        Next

        ' The entry not yet written to the sheet replaces the text of its cell.
        Dim FirstMemoRow As BoQTaskImage = Image.BoQTaskBuffer(0)
        If NewText <> "" OrElse NewFormula <> "" Then
            If Column = ColumnItem Then
                FirstMemoRow.Item = NewText
            ElseIf Column = ColumnQty Then
                FirstMemoRow.Quantity = If(NewFormula <> "", NewFormula, NewText)
            ElseIf Column = ColumnUnit Then
                FirstMemoRow.Unit = NewText
            ElseIf Column = ColumnDesc Then
                FirstMemoRow.Description = NewText
            End If
        End If
        Description = FirstMemoRow.Description

        Return Image.ToBytes()
    End Function
#End Region

#Region "Fonts of a level"
    ''' <summary>
    ''' Gives the active row of the expanded sheet the font of a level of the font image (1 to 8
    ''' the levels of the description, 10 the basic font, 12 the totals, 14 the grand total), as
    ''' FormatRow does for the rows of a level; OtherRows takes the fonts of the rows added under
    ''' the first row of an item.
    ''' </summary>
    Private Sub ApplyPoliceByLevel(Level As Integer, Optional OtherRows As Boolean = False)
        Dim Row As Integer = wbView.ActiveCell.Row
        FormatRow(Row, Row, Level, False, True, OtherRows, True)
    End Sub
#End Region

#Region "Copy, cut and delete"
    ''' <summary>
    ''' A normal copy puts the selection on the clipboard, as the view's copy command does. Cut
    ''' and delete give the data pasted over the selection to empty it: empty texts of its size.
    ''' </summary>
    Friend Function Copy(Type As CopyType) As DataObject
        If Type = CopyType.normal Then
            wbView.ActiveCommandManager.Execute(New SpreadsheetGear.Commands.CommandRange.Copy(wbView.RangeSelection))
            Return Nothing
        End If
        Dim EmptyRow As String = New String(ControlChars.Tab, Math.Max(wbView.RangeSelection.ColumnCount - 1, 0))
        Dim EmptyText As New System.Text.StringBuilder
        For Row As Integer = 1 To wbView.RangeSelection.RowCount
            EmptyText.Append(EmptyRow).Append(ControlChars.CrLf)
        Next
        Dim Data As New DataObject
        Data.SetData(DataFormats.Text, EmptyText.ToString)
        Return Data
    End Function
#End Region

#Region "Names"
    ''' <summary>
    ''' The names of the BoQ workbook, with the global variables of the estimate, in the name
    ''' manager. A change of names is recorded with the estimate.
    ''' </summary>
    Friend Sub ManageNames()
        Using NameManager As New MelneRia.frmNameManager(estimate.MyAPI, wbView, Nothing, False, False, estimate.GetGlobalVariables(-1))
            NameManager.ShowDialog()
            If NameManager.ChangesDone Then estimate.mustrecord = True
        End Using
    End Sub
#End Region

End Class
End Namespace
