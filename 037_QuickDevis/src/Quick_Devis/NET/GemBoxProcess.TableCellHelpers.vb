' Formats the GemBox Document tables used for WBS output and prepares appendix lists for them.
' Border drawing skips the header and total rows. Separator rows and hyperlink paragraphs are
' built from formatting already in the table, and a pipe-separated appendix string is split into
' files to keep in place and files to post as appendixes. The methods read the class-level
' document and ds members. PlaceHyperlinkInCell only returns a paragraph, so the caller must
' insert it. With Option Strict Off, the cells typed as Object are bound late.
Option Strict Off
Option Explicit On
Imports LorsaTroAPI
Imports QdvObjectManager
Imports Excel = Microsoft.Office.Interop.Excel
Imports Word = Microsoft.Office.Interop.Word
Imports PrintProperties
Imports MelneRia
Imports Quick_Devis.NET.ManagementOfTime
Imports System.Windows.Forms
Imports DM = LorsaTro.ManagementBridge
Imports LorsaTro.Common
Imports LorsaTro.Data.Classes
Imports LorsaTroGroupManager
Imports univ = LorsaTro.Data.Classes.Universal
Imports System.Linq
Imports LorsaTro.WorkbookView
Imports uni = LorsaTro.Data.Classes.Universal
Imports GemBox.Document
Imports GemBox.Document.Tables

Namespace Quick_Devis.NET
Partial Friend Class GemBoxProcess

#Region "Sub functions that are called from the preceding"

    ''' <summary>
    ''' Draws one kind of border on each body cell instead of at table level, so rows excluded as
    ''' header or total get no such border from this call. Any BorderType other than
    ''' InsideHorizontal, InsideVertical or All leaves the table unchanged.
    ''' </summary>
    Private Sub SetBordersDefinedAtCellLevel(ByRef MyTable As GemBox.Document.Tables.Table,
                                            BorderType As GemBox.Document.MultipleBorderTypes,
                                            BorderStyle As GemBox.Document.BorderStyle,
                                            BorderColor As GemBox.Document.Color,
                                            BorderThickness As Integer,
                                            HasHeaderLine As Boolean, HasTotalLine As Boolean)

        Select Case BorderType
            Case GemBox.Document.MultipleBorderTypes.InsideHorizontal
                ' The table-level border is cleared first; otherwise it would still show on the
                ' header and total rows.
                MyTable.TableFormat.Borders.SetBorders(GemBox.Document.MultipleBorderTypes.InsideHorizontal, GemBox.Document.BorderStyle.None, GemBox.Document.Color.Black, 1)
                For i = 0 To MyTable.Rows.Count - 1
                    If Not (HasHeaderLine And i = 0) And Not (HasTotalLine And i = MyTable.Rows.Count - 1) Then
                        For j = 0 To MyTable.Columns.Count - 1
                            ' A row can have fewer cells than the table has columns, for example
                            ' after merging, so missing cells are skipped.
                            If j <= MyTable.Rows(i).Cells.Count - 1 Then
                                Dim MyCell As Object = MyTable.Rows(i).Cells(j)
                                ' The first body row gets only a top border, the last body row
                                ' only a bottom one, and the rows between get both. With a header
                                ' and a total in 5 rows, rows 1 to 3 are drawn: row 1 top, row 2
                                ' both, row 3 bottom. If there is a single body row, only its top
                                ' border is set.
                                If (i = 0 And Not HasHeaderLine) Or (i = 1 And HasHeaderLine) Then
                                    'For a WBS cell, the borders above the columns heads are always to be defined
                                    MyCell.CellFormat.Borders.SetBorders(GemBox.Document.MultipleBorderTypes.Top, BorderStyle, BorderColor, BorderThickness)
                                ElseIf (i = MyTable.Rows.Count - 1 And Not HasTotalLine) Or (i = MyTable.Rows.Count - 2 And HasTotalLine) Then
                                    MyCell.CellFormat.Borders.SetBorders(GemBox.Document.MultipleBorderTypes.Bottom, BorderStyle, BorderColor, BorderThickness)
                                Else
                                    MyCell.CellFormat.Borders.SetBorders(GemBox.Document.MultipleBorderTypes.Top, BorderStyle, BorderColor, BorderThickness)
                                    MyCell.CellFormat.Borders.SetBorders(GemBox.Document.MultipleBorderTypes.Bottom, BorderStyle, BorderColor, BorderThickness)
                                End If
                            End If
                        Next j
                    End If
                Next i
            Case GemBox.Document.MultipleBorderTypes.InsideVertical
                MyTable.TableFormat.Borders.SetBorders(GemBox.Document.MultipleBorderTypes.InsideVertical, GemBox.Document.BorderStyle.None, GemBox.Document.Color.Black, 1)
                For i = 0 To MyTable.Rows.Count - 1
                    If Not (HasHeaderLine And i = 0) And Not (HasTotalLine And i = MyTable.Rows.Count - 1) Then
                        For j = 0 To MyTable.Columns.Count - 1
                            If j <= MyTable.Rows(i).Cells.Count - 1 Then
                                Dim MyCell As Object = MyTable.Rows(i).Cells(j)
                                ' The first column gets only a left border, the last only a right
                                ' one, and the others both. A one-column table takes the j = 0
                                ' branch, so it gets a left border only.
                                If j = 0 Then
                                    MyCell.CellFormat.Borders.SetBorders(GemBox.Document.MultipleBorderTypes.Left, BorderStyle, BorderColor, BorderThickness)
                                ElseIf j = MyTable.Columns.Count - 1 Then
                                    MyCell.CellFormat.Borders.SetBorders(GemBox.Document.MultipleBorderTypes.Right, BorderStyle, BorderColor, BorderThickness)
                                Else
                                    MyCell.CellFormat.Borders.SetBorders(GemBox.Document.MultipleBorderTypes.Left, BorderStyle, BorderColor, BorderThickness)
                                    MyCell.CellFormat.Borders.SetBorders(GemBox.Document.MultipleBorderTypes.Right, BorderStyle, BorderColor, BorderThickness)
                                End If
                            End If
                        Next j
                    End If
                Next i
            Case GemBox.Document.MultipleBorderTypes.All
                ' All borders at table level are cleared, and each body cell then gets all four
                ' sides with the requested style.
                MyTable.TableFormat.Borders.SetBorders(GemBox.Document.MultipleBorderTypes.All, GemBox.Document.BorderStyle.None, GemBox.Document.Color.Black, 1)
                For i = 0 To MyTable.Rows.Count - 1
                    If Not (HasHeaderLine And i = 0) And Not (HasTotalLine And i = MyTable.Rows.Count - 1) Then
                        For j = 0 To MyTable.Columns.Count - 1
                            If j <= MyTable.Rows(i).Cells.Count - 1 Then
                                MyTable.Rows(i).Cells(j).CellFormat.Borders.SetBorders(GemBox.Document.MultipleBorderTypes.All, BorderStyle, BorderColor, BorderThickness)
                            End If
                        Next j
                    End If
                Next i

        End Select

    End Sub
    ''' <summary>
    ''' Adds a separator row. It copies the first body row (row 1 when the pattern has a header,
    ''' otherwise row 0) so that cell formatting carries over, then empties the copy. The table must
    ''' already hold that row.
    ''' </summary>
    Private Sub InsertABlankRow(ByVal TheWBS As GemBox.Document.Tables.Table, ByVal IndexOfWBS As Integer)
        Dim MyNewRow As GemBox.Document.Tables.TableRow = Nothing
        If ds.PatternWBS(IndexOfWBS).HasHeader Then
            MyNewRow = TheWBS.Rows(1).Clone(True)
        Else
            MyNewRow = TheWBS.Rows(0).Clone(True)
        End If
        For Each Cell In MyNewRow.Cells
            ' Blocks are removed one at a time until none are left, which leaves the cell itself
            ' and its format in place.
            Do While Cell.Blocks.Count > 0
                Cell.Blocks.RemoveAt(0)
            Loop
        Next

        ' The row height is forced to exactly HeightOfSeparators, so the emptied row neither grows
        ' nor shrinks.
        Dim MyHeight As New GemBox.Document.Tables.TableRowHeight(ds.PatternWBS(IndexOfWBS).HeightOfSeparators, GemBox.Document.Tables.TableRowHeightRule.Exact)
        MyNewRow.RowFormat.Height = MyHeight
        ' A height of zero hides the row instead of showing a zero-height line.
        If ds.PatternWBS(IndexOfWBS).HeightOfSeparators = 0 Then MyNewRow.RowFormat.Hidden = True
        'We add a row between two items. The way it is done (best judged by trial and error) is
        'different whether the rows has a total line or not.
        If Not ds.PatternWBS(IndexOfWBS).HasTotalLine Then
            TheWBS.Rows.Add(MyNewRow)
        Else
            ' Inserting at Count - 1 places the separator before the last row, so the total line
            ' stays at the bottom.
            TheWBS.Rows.Insert(TheWBS.Rows.Count - 1, MyNewRow)
        End If
    End Sub
    ''' <summary>
    ''' Builds a paragraph that holds a bookmark hyperlink showing TheText. The paragraph format is
    ''' copied from the paragraph of the first run found anywhere in the cell, or left at the
    ''' default when the cell has no run. The cell itself is not changed.
    ''' </summary>
    Private Function PlaceHyperlinkInCell(ByVal TheCell As Tables.TableCell, ByVal Hyperlink As String, ByVal TheText As String) As GemBox.Document.Paragraph

        Dim TheParagraph As GemBox.Document.Paragraph = Nothing
        For Each Run As GemBox.Document.Run In TheCell.GetChildElements(True, GemBox.Document.ElementType.Run)
            ' Only the first run matters; the loop exits right after taking its parent paragraph.
            TheParagraph = DirectCast(Run.Parent, GemBox.Document.Paragraph)
            Exit For
        Next
        Dim MyPara As GemBox.Document.Paragraph = Nothing
        If IsNothing(TheParagraph) Then
            MyPara = New GemBox.Document.Paragraph(document)
        Else
            MyPara = New GemBox.Document.Paragraph(document) With {.ParagraphFormat = TheParagraph.ParagraphFormat.Clone()}
        End If
        Dim myRun As GemBox.Document.Run = Nothing
        myRun = New GemBox.Document.Run(document)
        myRun.Text = TheText
        ' IsBookmarkLink makes Hyperlink name a bookmark in this document rather than an external
        ' address.
        Dim MyHyperlink As GemBox.Document.Hyperlink = New GemBox.Document.Hyperlink(document, Hyperlink, "") With {.IsBookmarkLink = True}
        ' The run takes the document's "Hyperlink" character style, so the link looks like one.
        myRun.CharacterFormat.Style = DirectCast(document.Styles("Hyperlink"), GemBox.Document.CharacterStyle)
        MyHyperlink.DisplayInlines.Add(myRun)
        MyPara.Inlines.Add(MyHyperlink)
        Return MyPara


    End Function

    ''' <summary>
    ''' Splits PathToAppendix on "|". Entries with the {KEEPINPLACE} marker, in any case, have the
    ''' marker removed, pass through AdaptRelativePath and go into ToKeepInPlace. Other non-blank
    ''' entries are rejoined with "|" into ToPostAsAppendixes. For example,
    ''' "a.pdf|b.docx{KeepInPlace}| |c.pdf" gives ToKeepInPlace = {AdaptRelativePath("b.docx")} and
    ''' ToPostAsAppendixes = "a.pdf|c.pdf". ToKeepInPlace stays Nothing when no entry is marked.
    ''' </summary>
    Private Sub SplitAppendixesAndKeepInPlace(ByVal PathToAppendix As String, ByRef ToKeepInPlace() As String, ByRef ToPostAsAppendixes As String)
        Dim ToBeDealtWith As String() = Split(PathToAppendix, "|")
        'We search for files to be kept in place
        ToPostAsAppendixes = "" : ToKeepInPlace = Nothing
        Dim Counter As Integer = 0
        If Not IsNothing(ToBeDealtWith) Then
            For i = 0 To UBound(ToBeDealtWith)
                ' Blank or whitespace-only entries are dropped from both outputs.
                If Trim(ToBeDealtWith(i)) <> "" Then
                    If InStr(ToBeDealtWith(i).ToUpper, "{KEEPINPLACE}") > 0 Then
                        ' Joins the text before the marker with the text after it; 13 is the
                        ' length of "{KEEPINPLACE}". Only the first marker in an entry is removed.
                        Dim myFS As String = Microsoft.VisualBasic.Left(ToBeDealtWith(i), InStr(ToBeDealtWith(i).ToUpper, "{KEEPINPLACE}") - 1) & Microsoft.VisualBasic.Mid(ToBeDealtWith(i), InStr(ToBeDealtWith(i).ToUpper, "{KEEPINPLACE}") + 13)
                        ' An entry that held only the marker adds nothing.
                        If myFS.Trim <> "" Then

                            If IsNothing(ToKeepInPlace) Then
                                ReDim ToKeepInPlace(0)
                            Else
                                ReDim Preserve ToKeepInPlace(UBound(ToKeepInPlace) + 1)
                            End If
                            ' Counter always equals the number of paths stored so far, so it is
                            ' the index of the slot just added.
                            ToKeepInPlace(Counter) = AdaptRelativePath(myFS)
                            Counter = Counter + 1
                        End If
                    Else
                        If ToPostAsAppendixes = "" Then
                            ' Unmarked entries are kept as written, untrimmed and without path
                            ' adaptation.
                            ToPostAsAppendixes = ToBeDealtWith(i)
                        Else
                            ToPostAsAppendixes &= "|" & ToBeDealtWith(i)
                        End If
                    End If
                End If
            Next
        Else
            ToKeepInPlace = Nothing
            ToPostAsAppendixes = ""
        End If

    End Sub
#End Region

#Region "To be updated (possibly)"
#End Region

End Class
End Namespace
