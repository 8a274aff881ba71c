Imports SpreadsheetGear
Imports Ixdaza.CommonApi.BlobManagement

Namespace Quick_Devis.NET
Partial Public Class clPartnerApplications

#Region "Memo of an imported item of the bill of quantities"
    ''' <summary>
    ''' The memo (BoQTaskImage bytes) of an item of an imported partner sheet, laid out as the
    ''' importers write it: column 2 the item number, 3 the description, 4 the unit, 5 the
    ''' quantity. The rows of comment below the item (only a description: no level in column 1,
    ''' no item, unit or quantity) belong to its memo. PriceType 1 is a "p.m." item (pro memoria):
    ''' it has no quantity.
    ''' </summary>
    Private Function GetBytes2Write2BoqMemo(ws As IWorksheet, Row As Integer, PriceType As Integer) As Byte()
        Dim LastRow As Integer = Row
        Dim LastUsedRow As Integer = ws.UsedRange.Row + ws.UsedRange.RowCount - 1
        While LastRow + 1 <= LastUsedRow _
                AndAlso ws.Cells(LastRow + 1, 1).Text.Trim = "" _
                AndAlso ws.Cells(LastRow + 1, 2).Text.Trim = "" _
                AndAlso ws.Cells(LastRow + 1, 3).Text.Trim <> "" _
                AndAlso ws.Cells(LastRow + 1, 4).Text.Trim = "" _
                AndAlso ws.Cells(LastRow + 1, 5).Text.Trim = ""
            LastRow += 1
        End While

        Dim Image As New BoQTaskImage
        Image.SetSize(LastRow - Row + 1)
        For r As Integer = Row To LastRow
            Dim MemoRow As BoQTaskImage = Image.BoQTaskBuffer(r - Row)
            Dim DescriptionCell As IRange = ws.Cells(r, 3)
            MemoRow.Item = ws.Cells(r, 2).Text
            MemoRow.Description = DescriptionCell.Text
            MemoRow.Unit = ws.Cells(r, 4).Text
            If r = Row AndAlso PriceType <> 1 Then MemoRow.Quantity = ws.Cells(r, 5).Formula
            MemoRow.ForeColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(DescriptionCell.Font.Color)
            MemoRow.BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(DescriptionCell.Interior.Color)
            MemoRow.Halign = CType(DescriptionCell.HorizontalAlignment, Ixdaza.CommonApi.ColumnHalign)
            MemoRow.Valign = CType(DescriptionCell.VerticalAlignment, Ixdaza.CommonApi.ColumnValign)
            MemoRow.WrapText = DescriptionCell.WrapText
            MemoRow.FontBold = DescriptionCell.Font.Bold
            MemoRow.FontItalic = DescriptionCell.Font.Italic
            MemoRow.FontStrikeThrough = DescriptionCell.Font.Strikethrough
            MemoRow.FontUnderlined = DescriptionCell.Font.Underline <> UnderlineStyle.None
            MemoRow.FontName = DescriptionCell.Font.Name
            MemoRow.FontSize = CInt(DescriptionCell.Font.Size)
        Next
        Return Image.ToBytes()
    End Function
#End Region

End Class
End Namespace
