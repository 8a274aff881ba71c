' Helpers for building a GemBox document. They insert external .docx files or pictures into a
' section, writing an error or blank paragraph when insertion cannot happen. They also remove
' bookmarked paragraphs, fill family-total rows, and merge duplicate table rows by summing their
' quantity and total columns. They share the class's document, the ds patterns, the
' MinutesOfWBSSheet worksheet and the GlobalErrorWasMet flag. RemoveDoublonsIfNeeded relies on
' SumTwoCells, which borrows row 0 of the worksheet to format each sum.
Imports System.IO
Imports GemBox.Document
Imports GemBox.Document.Tables
Imports QDAPI
Imports MelneRia
Imports My.Resources
Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Friend Class GemBoxProcess

    ''' <summary>
    ''' AdditionalIndex is a running offset from TopPositionInSection, so consecutive insertions
    ''' stack in order. Each paragraph this method adds raises it by one. An empty path adds nothing
    ''' and leaves it unchanged.
    ''' </summary>
    Private Function InsertDocumentInSection(TheDocumentChild As String, ParentSection As Section, TopPositionInSection As Integer, ByRef AdditionalIndex As Integer, Optional ListOfBookmarks As String = "", Optional ListOfTexts As String = "", Optional ReferencedIndex As Integer = -1, Optional HexIndexOfMinuteRowRow As String = "", Optional LineNumberOfMinuteRow As Integer = 0) As Boolean
        InsertDocumentInSection = False
        Dim ToInsertBlocks As Boolean = False
        If TheDocumentChild <> "" Then
            If System.IO.File.Exists(TheDocumentChild) Then
                Dim TheChildDocument As DocumentModel = Nothing
                Dim ThePicture As Picture = Nothing
                ' Only a .docx extension (any case) is loaded as a document. Every other extension
                ' goes through GetPictureFromFile.
                If System.IO.Path.GetExtension(TheDocumentChild).ToLower = ".docx" Then
                    Try
                        TheChildDocument = DocumentModel.Load(TheDocumentChild, LoadOptions.DocxDefault)
                    Catch ex As Exception
                        ' ToInsertBlocks here means loading failed, so a message paragraph is
                        ' inserted in place of the content.
                        ToInsertBlocks = True
                    End Try

                Else
                    Try
                        ThePicture = GetPictureFromFile(TheDocumentChild)
                    Catch ex As Exception
                        ToInsertBlocks = True
                    End Try
                End If
                ' Exactly one of TheChildDocument and ThePicture is set at this point; the other
                ' stays Nothing.
                If Not ToInsertBlocks Then
                    InsertDocument(TheChildDocument, ThePicture, True, Nothing, ParentSection, TopPositionInSection, AdditionalIndex, HexIndexOfMinuteRowRow, LineNumberOfMinuteRow, ListOfBookmarks, ListOfTexts, 0, ReferencedIndex, -1)
                Else
                    Dim MySimpleTextParagraph As New Paragraph(document)
                    Dim ErrorMesg As String = CannotInsertDocument + " " + TheDocumentChild
                    GlobalErrorWasMet = True
                    ClGemBoxInAPI.PutTextInParagraph(MySimpleTextParagraph, ErrorMesg, document, Nothing, "")
                    ' The paragraph goes at TopPositionInSection + AdditionalIndex. For example,
                    ' with top 5 and offset 2 it lands at block 7 and the offset becomes 3.
                    ParentSection.Blocks.Insert(TopPositionInSection + AdditionalIndex, MySimpleTextParagraph)
                    AdditionalIndex += 1
                End If

                TheChildDocument = Nothing
                ThePicture = Nothing
            Else
                ' When missing files are ignored, an empty paragraph is still inserted, so the
                ' offset advances the same way as for a reported error.
                If Not ds.IgnoreAllMissingFiles Then
                    Dim MySimpleTextParagraph As New Paragraph(document)
                    ' Unlike the load-failure message, no space is added between the text and the
                    ' path.
                    Dim ErrorMesg As String = CannotFindDocument + TheDocumentChild
                    GlobalErrorWasMet = True
                    ClGemBoxInAPI.PutTextInParagraph(MySimpleTextParagraph, ErrorMesg, document, Nothing, "")
                    ParentSection.Blocks.Insert(TopPositionInSection + AdditionalIndex, MySimpleTextParagraph)
                    AdditionalIndex += 1
                Else
                    Dim MySimpleTextParagraph As New Paragraph(document)
                    ClGemBoxInAPI.PutTextInParagraph(MySimpleTextParagraph, "", document, Nothing, "")
                    ParentSection.Blocks.Insert(TopPositionInSection + AdditionalIndex, MySimpleTextParagraph)
                    AdditionalIndex += 1
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Deletes the whole paragraph that holds the bookmark's start, not just the bookmark. It does
    ''' nothing when the document has no entry for the name or GetParentSection finds no section.
    ''' </summary>
    Private Sub RemoveCompleteParagraphOfBookmark(TheBookmark As Bookmark)
        Dim TheName As String = TheBookmark.Name
        If Not IsNothing(document.Bookmarks.Item(TheName)) Then
            ' Assumes the bookmark start sits directly in a Paragraph; the Idx filled by
            ' GetParentSection is not used afterwards.
            Dim AParagraphOfBookmark As Paragraph = TheBookmark.Start.Parent
            Dim Idx As Integer = -1
            Dim AParentSection = GetParentSection(AParagraphOfBookmark, Idx)
            If Not IsNothing(AParentSection) Then
                Dim AbsoluteIndex As Integer = AParentSection.Blocks.IndexOf(AParagraphOfBookmark)
                AParentSection.Blocks.RemoveAt(AbsoluteIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills RowToClone in place to act as a family subtotal row, then clears the running totals
    ''' for the next family.
    ''' </summary>
    Private Sub InsertAFamilyTotal(ByRef RowToClone As TableRow, DescriptionColumn As Integer, StringToSortWith As String, IndexOfWBSInPattern As Integer, TotalsOfEachColumns() As Double)
        Dim j As Integer
        ' The row must have at least as many cells as NeedATotalByFamily has entries.
        ' SpecialTextTotalFieldOfFamilies is read at the same indices.
        For j = 0 To ds.PatternWBS(IndexOfWBSInPattern).NeedATotalByFamily.Length - 1
            Dim StrToEachCell As String = ds.PatternWBS(IndexOfWBSInPattern).SpecialTextTotalFieldOfFamilies(j)
            If ds.PatternWBS(IndexOfWBSInPattern).NeedATotalByFamily(j) Then
                ' Totals use the fixed format "0.00", without thousands separators. For example,
                ' 1234.5 becomes "1234.50".
                Dim DescriptionPara As Paragraph = ClGemBoxInAPI.PlaceTextInCell(RowToClone.Cells(j), Format(TotalsOfEachColumns(j), "0.00"), document)
                For Each aChildElement As Run In DescriptionPara.GetChildElements(True, ElementType.Run)
                    aChildElement.CharacterFormat.Bold = True
                    aChildElement.CharacterFormat.FontColor = GemBox.Document.Color.Black
                    aChildElement.CharacterFormat.UnderlineStyle = UnderlineType.None
                Next
                ' Inserting the new paragraph at 0 and then deleting from index 1 leaves it as the
                ' cell's only block.
                RowToClone.Cells(j).Blocks.Insert(0, DescriptionPara)
                While RowToClone.Cells(j).Blocks.Count > 1
                    RowToClone.Cells(j).Blocks.RemoveAt(1)
                End While
            Else
                ' Label columns show the configured text followed by the trimmed family key,
                ' right-aligned. With no text configured, the cell is emptied.
                If Trim(StrToEachCell) <> "" Then
                    Dim DescriptionPara As Paragraph = ClGemBoxInAPI.PlaceTextInCell(RowToClone.Cells(j), StrToEachCell + " " + Trim(StringToSortWith), document)
                    For Each aChildElement As Run In DescriptionPara.GetChildElements(True, ElementType.Run)
                        aChildElement.CharacterFormat.Bold = True
                        aChildElement.CharacterFormat.FontColor = GemBox.Document.Color.Black
                        aChildElement.CharacterFormat.UnderlineStyle = UnderlineType.None
                    Next
                    DescriptionPara.ParagraphFormat.Alignment = HorizontalAlignment.Right
                    RowToClone.Cells(j).Blocks.Insert(0, DescriptionPara)
                    While RowToClone.Cells(j).Blocks.Count > 1
                        RowToClone.Cells(j).Blocks.RemoveAt(1)
                    End While
                Else
                    While RowToClone.Cells(j).Blocks.Count > 0
                        RowToClone.Cells(j).Blocks.RemoveAt(0)
                    End While
                End If
            End If
        Next
        ' Resets entries 0 to 100 regardless of column count, so the caller's array needs at least
        ' 101 elements.
        For j = 0 To 100
            TotalsOfEachColumns(j) = 0
        Next
    End Sub

    ''' <summary>
    ''' Runs only when MergeDoubloons is set and StartingRow is at least 2. It compares rows
    ''' StartingRow to EndingRow, working upward from the bottom.
    ''' </summary>
    Private Sub RemoveDoublonsIfNeeded(IndexOfWBSInPattern As Integer, ByRef TableToCheck As Table, StartingRow As Integer, EndingRow As Integer)
        If StartingRow >= 2 Then
            If ds.PatternWBS(IndexOfWBSInPattern).MergeDoubloons Then
                ' Holds the cell texts of row k, one entry per pattern field, so each earlier row
                ' l can be compared against them.
                Dim StringsInPrevious(ds.PatternWBS(IndexOfWBSInPattern).FieldsOfMinutesOfWBS.Count - 1) As Object
                For k = EndingRow To StartingRow Step -1
                    For i = 0 To ds.PatternWBS(IndexOfWBSInPattern).FieldsOfMinutesOfWBS.Count - 1
                        Dim ThisCell As TableCell = TableToCheck.Rows(k).Cells(i)
                        StringsInPrevious(i) = GetWholeTextInCell(ThisCell)
                    Next
                    ' Every row above k is checked. Quantity and family-total columns count as
                    ' equal without comparing, and the first differing column ends the check.
                    For l = k - 1 To StartingRow Step -1
                        Dim NumEquals As Integer = 0
                        For i = 0 To ds.PatternWBS(IndexOfWBSInPattern).FieldsOfMinutesOfWBS.Count - 1
                            ' Matches the field name after trimming and upper-casing, so "
                            ' quantity " also counts as the quantity column.
                            If Trim(UCase(ds.PatternWBS(IndexOfWBSInPattern).FieldsOfMinutesOfWBS(i))) = "QUANTITY" Then
                                NumEquals += 1
                            ElseIf ds.PatternWBS(IndexOfWBSInPattern).NeedATotalByFamily(i) Then
                                NumEquals += 1
                            Else
                                Dim ThisCell As TableCell = TableToCheck.Rows(l).Cells(i)
                                If StringsInPrevious(i) = GetWholeTextInCell(ThisCell) Then
                                    NumEquals += 1
                                Else
                                    Exit For
                                End If
                            End If
                        Next
                        ' All columns matched, so row k's quantity and total cells get the sum of
                        ' both rows. For example, quantities 2 in row k and 3 in row l become 5 in
                        ' row k.
                        If NumEquals = ds.PatternWBS(IndexOfWBSInPattern).FieldsOfMinutesOfWBS.Count Then
                            'add the quantity of this line at the previous.
                            For i = 0 To ds.PatternWBS(IndexOfWBSInPattern).FieldsOfMinutesOfWBS.Count - 1
                                Dim ResultCell As Paragraph = Nothing
                                If Trim(UCase(ds.PatternWBS(IndexOfWBSInPattern).FieldsOfMinutesOfWBS(i))) = "QUANTITY" Then
                                    ' Clones are summed, so neither source cell is altered before
                                    ' row k's blocks are replaced.
                                    Dim FirstCell As TableCell = TableToCheck.Rows(k).Cells(i).Clone(True)
                                    Dim SecondCell As TableCell = TableToCheck.Rows(l).Cells(i).Clone(True)
                                    ResultCell = SumTwoCells(FirstCell, SecondCell, i)
                                ElseIf ds.PatternWBS(IndexOfWBSInPattern).NeedATotalByFamily(i) Then
                                    Dim FirstCell As TableCell = TableToCheck.Rows(k).Cells(i).Clone(True)
                                    Dim SecondCell As TableCell = TableToCheck.Rows(l).Cells(i).Clone(True)
                                    ResultCell = SumTwoCells(FirstCell, SecondCell, i)
                                End If
                                If Not IsNothing(ResultCell) Then
                                    While TableToCheck.Rows(k).Cells(i).Blocks.Count > 0
                                        TableToCheck.Rows(k).Cells(i).Blocks.RemoveAt(0)
                                    End While
                                    TableToCheck.Rows(k).Cells(i).Blocks.Add(ResultCell)
                                End If
                            Next
                            ' Row l stays in the table; its first cell only gets this fixed
                            ' background color.
                            TableToCheck.Rows(l).Cells(0).CellFormat.BackgroundColor = New GemBox.Document.Color(10, 20, 30)
                        End If
                    Next
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Blank or non-numeric text counts as 0. The result keeps the target cell's first-paragraph
    ''' formatting and replaces only its first run's text.
    ''' </summary>
    Private Function SumTwoCells(ByRef SourceCell As TableCell, ByRef TargetCell As TableCell, ColumnPosition As Integer) As Paragraph
        Dim FirstStr As String = GetWholeTextInCell(SourceCell)
        Dim SecondStr As String = GetWholeTextInCell(TargetCell)
        Dim FirstNum As Double = 0
        If FirstStr.Trim <> "" Then
            If IsNumeric(FirstStr) Then
                FirstNum = CDbl(GetWholeTextInCell(SourceCell))
            End If
        End If
        Dim SecondNum As Double = 0
        If SecondStr.Trim <> "" Then
            If IsNumeric(SecondStr) Then
                SecondNum = CDbl(GetWholeTextInCell(TargetCell))
            End If
        End If
        Dim ResultNum As Double = SecondNum + FirstNum
        ' Writing the sum into row 0 of the worksheet and reading back Text applies that column's
        ' number format there. For example, 5 may come back as "5.00".
        MinutesOfWBSSheet.Cells(0, ColumnPosition).Value = ResultNum
        Dim StringResult As Object = MinutesOfWBSSheet.Cells(0, ColumnPosition).Text
        ' TargetCell's first block must be a Paragraph. The clone is returned, so TargetCell
        ' itself is unchanged.
        Dim TargetParagraph As Paragraph = CType(TargetCell.Blocks(0), Paragraph).Clone(True)
        For Each anElement In TargetParagraph.Inlines
            Select Case anElement.ElementType
                Case ElementType.Run
                    CType(anElement, Run).Text = CStr(StringResult)
                    Exit For
            End Select
        Next
        Return TargetParagraph
    End Function

    ''' <summary>
    ''' Builds an empty row to append under the table: either a single cell spanning all columns, or
    ''' a copy of a body row with columns StartColMerge to EndColMerge joined.
    ''' </summary>
    Private Function GetProperlyMergedRow(ToPopulateAWBS As Boolean, IndexOfWBSInPattern As Integer, ByVal MinuteTable As Table, ByRef SpecialMerge As Boolean, ByRef StartColMerge As Integer) As TableRow

        'Start Merge of the WBS table.
        Dim EndColMerge As Integer = 0
        ' Merge bounds are 1-based column numbers taken from the WBS pattern or the minutes
        ' pattern.
        If ToPopulateAWBS Then
            'this must be done in the event of Filters considering wbs.
            StartColMerge = ds.PatternWBS(IndexOfWBSInPattern).StartMergeColumn
            EndColMerge = ds.PatternWBS(IndexOfWBSInPattern).EndMergeColumn
        Else
            StartColMerge = ds.PatternMinutes.StartMergeColumn
            EndColMerge = ds.PatternMinutes.EndMergeColumn
        End If
        ' Special merging needs both bounds positive, both within the column count, and a span
        ' narrower than the table. SpecialMerge is only ever set to True here, so a True passed in
        ' stays True.
        If StartColMerge > 0 And EndColMerge > 0 Then
            If EndColMerge - StartColMerge + 1 < MinuteTable.Columns.Count Then
                If EndColMerge <= MinuteTable.Columns.Count And StartColMerge <= MinuteTable.Columns.Count Then
                    SpecialMerge = True
                End If
            End If
        End If
        Dim nameLastRow As TableRow
        If Not SpecialMerge Then
            'this must be done before the WBS gets a quantity column rewritten because it may cause the disappearance of unwanted columns.
            nameLastRow = New TableRow(document, New TableCell() {New TableCell(document, New Block() {New Paragraph(document)}) With {.ColumnSpan = GetColumnCountOfLastRow(MinuteTable)}})
        Else
            Dim MergedRow As TableRow = Nothing
            ' HasHeader comes from the WBS pattern when ToPopulateAWBS is True, else from the minutes pattern.
            If (ToPopulateAWBS AndAlso ds.PatternWBS(IndexOfWBSInPattern).HasHeader) OrElse (Not ToPopulateAWBS AndAlso ds.PatternMinutes.HasHeader) Then
                ' Row 1 is used as the template when there is a header, because row 0 is then the
                ' header row.
                MergedRow = MinuteTable.Rows(1).Clone(True)
            Else
                MergedRow = MinuteTable.Rows(0).Clone(True)
            End If
            For Each aCell In MergedRow.Cells
                While aCell.Blocks.Count > 0
                    aCell.Blocks.RemoveAt(0)
                End While
            Next
            ' Dropping EndColMerge - StartColMerge trailing cells offsets the extra span given to
            ' the merged cell. For example, with 6 columns, start 2 and end 4, two cells go and
            ' cell index 1 spans 3, which keeps the total width at 6.
            For j = 0 To EndColMerge - StartColMerge - 1
                MergedRow.Cells.RemoveAt(MergedRow.Cells.Count - 1)
            Next
            MergedRow.Cells(StartColMerge - 1).ColumnSpan = EndColMerge - StartColMerge + 1
            nameLastRow = MergedRow
        End If
        Return nameLastRow
    End Function
End Class
End Namespace
