Imports System.IO
Imports GemBox.Document
Imports GemBox.Document.Tables
Imports SpreadsheetGear
Imports DocColor = GemBox.Document.Color

Namespace QDAPI

    ''' <summary>
    ''' Helpers of the Word reports (documents read and written with GemBox.Document): texts put
    ''' into cells and paragraphs, formats taken from spreadsheet cells, bookmarks, and areas of
    ''' workbooks inserted as tables.
    ''' </summary>
    Public Class clGemBoxForSets

        ''' <summary>The text without carriage returns, line feeds and tabs.</summary>
        Public Function RemoveChar13and10and9(ByVal Text As String) As String
            If Text Is Nothing Then Return ""
            Return Text.Replace(vbCr, "").Replace(vbLf, "").Replace(vbTab, "")
        End Function

        Private Shared Function FirstRun(p As Paragraph) As Run
            For Each e In p.GetChildElements(True, ElementType.Run)
                Return CType(e, Run)
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Writes a text in a cell of a table: the cell keeps one paragraph (with the format of its
        ''' first paragraph and the font of its first text), holding the text. Returns the paragraph.
        ''' </summary>
        Public Function PlaceTextInCell(ByVal Cell As TableCell, Optional ByVal Text As String = "", Optional ByVal Document As DocumentModel = Nothing) As Paragraph
            Dim doc = If(Document, Cell.Document)
            Dim model As Paragraph = Nothing
            For Each b In Cell.Blocks
                model = TryCast(b, Paragraph)
                If model IsNot Nothing Then Exit For
            Next
            Dim p As New Paragraph(doc)
            Dim format As CharacterFormat = Nothing
            If model IsNot Nothing Then
                p.ParagraphFormat = model.ParagraphFormat.Clone()
                Dim r = FirstRun(model)
                If r IsNot Nothing Then format = r.CharacterFormat.Clone() Else format = model.CharacterFormatForParagraphMark.Clone()
            End If
            Cell.Blocks.Clear()
            Dim lines = If(Text, "").Replace(vbCrLf, vbLf).Split(ChrW(10))
            For i = 0 To lines.Length - 1
                If i > 0 Then p.Inlines.Add(New SpecialCharacter(doc, SpecialCharacterType.LineBreak))
                If lines(i) <> "" Then p.Inlines.Add(If(format Is Nothing, New Run(doc, lines(i)), New Run(doc, lines(i), format)))
            Next
            Cell.Blocks.Add(p)
            Return p
        End Function

        ''' <summary>
        ''' Adds a text to a paragraph, with the font of a model run when given; with a bookmark
        ''' name the text is bookmarked.
        ''' </summary>
        Public Sub PutTextInParagraph(ByVal Paragraph As Paragraph, ByVal Text As String, ByVal Document As DocumentModel, ByVal ModelRun As Run, ByVal BookmarkName As String)
            Dim doc = If(Document, Paragraph.Document)
            Dim run = If(ModelRun Is Nothing, New Run(doc, If(Text, "")), New Run(doc, If(Text, ""), ModelRun.CharacterFormat))
            If String.IsNullOrEmpty(BookmarkName) Then
                Paragraph.Inlines.Add(run)
            Else
                Paragraph.Inlines.Add(New BookmarkStart(doc, BookmarkName))
                Paragraph.Inlines.Add(run)
                Paragraph.Inlines.Add(New BookmarkEnd(doc, BookmarkName))
            End If
        End Sub

        ''' <summary>
        ''' The name a bookmark has in the document: the name itself, the name given for it in the
        ''' table of bookmarks ("name=real name" or "name|real name"), or the same name in another
        ''' case; "" when the document has none.
        ''' </summary>
        Public Function GetTrueBookmarkName(ByVal Name As String, Optional ByVal BookmarkTable As String() = Nothing, Optional ByVal Document As DocumentModel = Nothing) As String
            Dim wanted = If(Name, "").Trim()
            If wanted = "" Then Return ""
            If BookmarkTable IsNot Nothing Then
                For Each entry In BookmarkTable
                    If entry Is Nothing Then Continue For
                    Dim parts = entry.Split({"="c, "|"c}, 2)
                    If parts.Length = 2 AndAlso parts(0).Trim().Equals(wanted, StringComparison.OrdinalIgnoreCase) Then wanted = parts(1).Trim() : Exit For
                Next
            End If
            If Document Is Nothing Then Return wanted
            Dim marks = Document.Bookmarks
            If marks(wanted) IsNot Nothing Then Return wanted
            For Each b In marks
                If b.Name.Equals(wanted, StringComparison.OrdinalIgnoreCase) Then Return b.Name
            Next
            Return ""
        End Function

        Private Shared Function ToDocColor(c As SpreadsheetGear.Color) As DocColor
            Return New DocColor(c.R, c.G, c.B)
        End Function

        ''' <summary>The alignment of a paragraph (and the vertical one of its cell) as in a spreadsheet cell.</summary>
        Public Sub FormatParagraphAlignment(ByVal Paragraph As Paragraph, ByVal Cell As TableCell, ByVal Range As IRange)
            If Paragraph Is Nothing OrElse Range Is Nothing Then Return
            Select Case Range.HorizontalAlignment
                Case SpreadsheetGear.HAlign.Center, SpreadsheetGear.HAlign.CenterAcrossSelection : Paragraph.ParagraphFormat.Alignment = HorizontalAlignment.Center
                Case SpreadsheetGear.HAlign.Right : Paragraph.ParagraphFormat.Alignment = HorizontalAlignment.Right
                Case SpreadsheetGear.HAlign.Justify, SpreadsheetGear.HAlign.Distributed : Paragraph.ParagraphFormat.Alignment = HorizontalAlignment.Justify
                Case SpreadsheetGear.HAlign.General
                    Paragraph.ParagraphFormat.Alignment = If(Range.Value IsNot Nothing AndAlso IsNumeric(Range.Value), HorizontalAlignment.Right, HorizontalAlignment.Left)
                Case Else : Paragraph.ParagraphFormat.Alignment = HorizontalAlignment.Left
            End Select
            If Cell IsNot Nothing Then
                Select Case Range.VerticalAlignment
                    Case SpreadsheetGear.VAlign.Center : Cell.CellFormat.VerticalAlignment = VerticalAlignment.Center
                    Case SpreadsheetGear.VAlign.Bottom : Cell.CellFormat.VerticalAlignment = VerticalAlignment.Bottom
                    Case Else : Cell.CellFormat.VerticalAlignment = VerticalAlignment.Top
                End Select
            End If
        End Sub

        ''' <summary>The font of the texts of a paragraph and the colour of its cell as in a spreadsheet cell.</summary>
        Public Sub FormatParagraphButAlignment(ByVal Paragraph As Paragraph, ByVal Cell As TableCell, ByVal Range As IRange)
            If Paragraph Is Nothing OrElse Range Is Nothing Then Return
            Dim font = Range.Font
            For Each e In Paragraph.GetChildElements(True, ElementType.Run)
                Dim f = CType(e, Run).CharacterFormat
                f.FontName = font.Name
                f.Size = font.Size
                f.Bold = font.Bold
                f.Italic = font.Italic
                f.Strikethrough = font.Strikethrough
                f.UnderlineStyle = If(font.Underline = SpreadsheetGear.UnderlineStyle.None, UnderlineType.None, UnderlineType.Single)
                f.FontColor = ToDocColor(font.Color)
            Next
            If Cell IsNot Nothing AndAlso Range.Interior.Pattern <> SpreadsheetGear.Pattern.None Then Cell.CellFormat.BackgroundColor = ToDocColor(Range.Interior.Color)
        End Sub

        ''' <summary>
        ''' Inserts an area of a workbook (a defined name, a sheet, or "Sheet!A1:D10") as a table
        ''' after the paragraph holding a bookmark. Returns "" when done, "CONTINUEFOR" when the
        ''' workbook or the area is missing (the next one may be tried), the error otherwise.
        ''' </summary>
        Public Function ProceedWithInsertAreas(ByVal WorkbookPath As String, ByVal BookmarkName As String, ByVal AreaName As String, ByVal FitToPage As Boolean,
                                               Optional ByVal AdjustRowHeight As Boolean = False, Optional ByVal BookmarkTable As String() = Nothing,
                                               Optional ByVal Document As DocumentModel = Nothing, Optional ByVal Estimate As Estimate = Nothing,
                                               Optional ByVal Workbook As IWorkbook = Nothing) As String
            Try
                Dim wb = Workbook
                If wb Is Nothing Then
                    If Not File.Exists(WorkbookPath) Then Return "CONTINUEFOR"
                    wb = Factory.GetWorkbook(WorkbookPath)
                End If
                Dim area As IRange = Nothing
                Try
                    Dim n = wb.Names(AreaName)
                    If n IsNot Nothing Then area = n.RefersToRange
                Catch
                End Try
                If area Is Nothing Then
                    Dim sheet = wb.Worksheets(AreaName)
                    If sheet IsNot Nothing Then area = sheet.UsedRange
                End If
                If area Is Nothing AndAlso AreaName.Contains("!") Then
                    Dim parts = AreaName.Split("!"c)
                    Dim sheet = wb.Worksheets(parts(0).Trim("'"c))
                    If sheet IsNot Nothing Then area = sheet.Range(parts(1))
                End If
                If area Is Nothing OrElse Document Is Nothing Then Return "CONTINUEFOR"
                Dim mark = Document.Bookmarks(GetTrueBookmarkName(BookmarkName, BookmarkTable, Document))
                If mark Is Nothing Then Return "CONTINUEFOR"
                Dim paragraph = TryCast(mark.Start.Parent, Paragraph)
                If paragraph Is Nothing OrElse paragraph.Parent Is Nothing Then Return "CONTINUEFOR"
                Dim table As New Table(Document, area.RowCount, area.ColumnCount)
                For r = 0 To area.RowCount - 1
                    If area(r, 0).EntireRow.Hidden Then Continue For
                    For c = 0 To area.ColumnCount - 1
                        Dim cell = table.Rows(r).Cells(c)
                        Dim p = PlaceTextInCell(cell, area(r, c).Text, Document)
                        FormatParagraphAlignment(p, cell, area(r, c))
                        FormatParagraphButAlignment(p, cell, area(r, c))
                    Next
                Next
                For r = area.RowCount - 1 To 0 Step -1
                    If area(r, 0).EntireRow.Hidden Then table.Rows.RemoveAt(r)
                Next
                Dim blocks = TryCast(CType(paragraph.Parent, Object).Blocks, BlockCollection)
                If blocks Is Nothing Then Return "The bookmark " & BookmarkName & " is not in a paragraph of the body."
                blocks.Insert(blocks.IndexOf(paragraph) + 1, table)
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

    End Class

End Namespace
