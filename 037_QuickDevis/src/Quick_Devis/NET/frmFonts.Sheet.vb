Imports Ixdaza.CommonApi.BlobManagement

Namespace Quick_Devis.NET
Partial Public Class frmFonts

    ''' <summary>The sample rows of the preview: 1 to 8 the levels, 10 the basic rows, 12 and 14 the totals (1 to 8 for the overhead).</summary>
    Private Function IsSampleRow(Row As Integer) As Boolean
        If OvhSheet IsNot Nothing Then Return Row >= 1 AndAlso Row <= 8
        Select Case Row
            Case 1 To 8, 10, 12, 14
                Return True
        End Select
        Return False
    End Function

    ''' <summary>True when the check box of the row (its linked cell in column A) is ticked.</summary>
    Private Function RowIsTicked(Row As Integer) As Boolean
        Dim Value As Object = wsheet.Cells(Row, 0).Value
        If Value Is Nothing Then Return False
        If TypeOf Value Is Boolean Then Return CBool(Value)
        Return String.Equals(Value.ToString, "True", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Syncs the toolbar with the selection: the font tools are enabled on a sample of column B
    ''' and show its font; elsewhere they are disabled. Load calls it with no sender or arguments.
    ''' </summary>
    Private Sub WorkbookView1_RangeSelectionChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs)
        Try
            Dim Range As SpreadsheetGear.IRange = WorkbookView1.RangeSelection
            Dim OnSamples As Boolean = Range IsNot Nothing AndAlso Range.Column = 1 AndAlso Range.ColumnCount = 1
            If OnSamples Then
                For Row As Integer = Range.Row To Range.Row + Range.RowCount - 1
                    If Not IsSampleRow(Row) Then OnSamples = False : Exit For
                Next
            End If
            If OnSamples Then
                Dim Cell As SpreadsheetGear.IRange = Range.Cells(0, 0)
                EnableFont(True, Cell)
                EnableFontName(True, Cell.Font.Name, CInt(Cell.Font.Size))
                EnableHalign(True, CType(Cell.HorizontalAlignment, Ixdaza.CommonApi.ColumnHalign))
                EnableForegroundColor(True)
                ' The templates of the overhead keep no background.
                EnableBackgroundColor(OvhSheet Is Nothing)
            Else
                EnableFont(False)
                EnableFontName(False)
                EnableHalign(False)
                EnableForegroundColor(False)
                EnableBackgroundColor(False)
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the preview back. For the bill of quantities, the fonts of the sample rows go into
    ''' FontImage (indexed by row) with the minutes mode. For the overhead, each ticked level
    ''' becomes the active template of that level (row 0, column 244 + level of the sheet, as
    ''' ApplyPoliceByLevel keeps it); an unticked level that was active stays configured.
    ''' </summary>
    Private Sub GetFontsFromSheet()
        If OvhSheet Is Nothing Then
            MinutesMode = chkMinutes.Checked
            If FontImage.BoQTaskBuffer Is Nothing OrElse FontImage.BoQTaskBuffer.Length < 15 Then FontImage.SetSize(15)
            For Row As Integer = 1 To 14
                If Not IsSampleRow(Row) Then Continue For
                Dim Cell As SpreadsheetGear.IRange = wsheet.Cells(Row, 1)
                Dim Image As BoQTaskImage = FontImage.BoQTaskBuffer(Row)
                Image.FontBold = Cell.Font.Bold
                Image.FontItalic = Cell.Font.Italic
                Image.FontStrikeThrough = Cell.Font.Strikethrough
                Image.FontUnderlined = Cell.Font.Underline <> SpreadsheetGear.UnderlineStyle.None
                Image.FontName = Cell.Font.Name
                Image.FontSize = CInt(Cell.Font.Size)
                Image.Halign = CType(Cell.HorizontalAlignment, Ixdaza.CommonApi.ColumnHalign)
                Image.ForeColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(Cell.Font.Color)
                Image.BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(Cell.Interior.Color)
            Next
        Else
            Dim WasProtected As Boolean = OvhSheet.ProtectContents
            OvhSheet.Unprotect("")
            Try
                For Level As Integer = 1 To 8
                    Dim Template As SpreadsheetGear.IRange = OvhSheet.Cells(0, 244 + Level)
                    If RowIsTicked(Level) Then
                        Dim Sample As SpreadsheetGear.IRange = wsheet.Cells(Level, 1)
                        Template.Font.Bold = Sample.Font.Bold
                        Template.Font.Italic = Sample.Font.Italic
                        Template.Font.Strikethrough = Sample.Font.Strikethrough
                        Template.Font.Underline = Sample.Font.Underline
                        Template.Font.Name = Sample.Font.Name
                        Template.Font.Size = Sample.Font.Size
                        Template.HorizontalAlignment = Sample.HorizontalAlignment
                        Template.Font.Color = Sample.Font.Color
                        Template.Value = "Active"
                    ElseIf Template.Text = "Active" Then
                        Template.Value = "Configured"
                    End If
                Next
            Finally
                If WasProtected Then OvhSheet.Protect("")
            End Try
        End If
    End Sub

End Class
End Namespace
