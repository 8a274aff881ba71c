' Builds the chapter part of a GemBox Word document from the WBS rows of the SpreadsheetGear
' estimate workbook, at the place marked by a "STARTCHAPTERS" bookmark. The method finds that
' bookmark's paragraph and section, then reads the first sheet's rows from the bottom up and
' inserts, straight after the marker paragraph, a heading for each row whose level is within
' range. After each heading it may add appendix links, stored documents read from the SQLite
' estimate database, minute tables filled from the pattern in ds, and embedded Word documents. It
' shares the document, the ds settings, MyOwnBookmark, GetTrackOfChaptersInAppendixes and
' GlobalErrorWasMet with the rest of the class. The marker paragraph is removed at the end.
Imports GemBox.Document
Imports GemBox.Document.Tables
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports System.Data.SQLite
Imports System.IO

Namespace Quick_Devis.NET

Partial Friend Class GemBoxProcess

    ''' <summary>
    ''' Returns an empty string on success, or a resource message when the template has no usable
    ''' STARTCHAPTERS bookmark; in that case nothing is inserted.
    ''' </summary>
    Private Function InsertChapters() As String

        ' This function inserts all the document structure


        Dim StartChaptersBookmark As Bookmark = Nothing
        ' Only the first matching bookmark is used; any later bookmark with the same name is
        ' ignored.
        For Each st As Bookmark In document.Bookmarks

            ' The match ignores case and surrounding spaces, so a bookmark named " StartChapters"
            ' is also accepted.
            If Trim(UCase(st.Name)) = "STARTCHAPTERS" Then

                StartChaptersBookmark = st
                Exit For

            End If

        Next st

        ' Without the marker there is no insertion point, so the method stops before it touches
        ' the workbook or the document.
        If IsNothing(StartChaptersBookmark) Then
            Return My.Resources.Resources.TemplateRequireChapters
        End If

        Dim theRun As Run = Nothing
        Dim TheParagraph As Paragraph = Nothing
        Dim TheSection As Section = Nothing


        ' Start.Parent or its Parent may not be a paragraph or a section, and the cast then
        ' throws. The empty Catch leaves the variable Nothing, and the check below turns that into
        ' an error message.
        Try
            TheParagraph = StartChaptersBookmark.Start.Parent
            TheSection = TheParagraph.Parent
        Catch
        End Try

        If IsNothing(TheParagraph) Or IsNothing(TheSection) Then

            Return My.Resources.Resources.StartChaptersMustMatch

        End If

        ' RunIndex is the anchor for every insertion below. New blocks go at RunIndex + 1 or
        ' RunIndex + AddCounter, so they follow the marker paragraph.
        Dim RunIndex As Integer = TheSection.Blocks.IndexOf(TheParagraph)

        ' The loop overwrites theRun on each pass, so it ends up holding the last run of the
        ' marker paragraph, or Nothing if the paragraph has none.
        For Each child As Element In TheParagraph.GetChildElements(True, ElementType.Run)

            theRun = CType(child, Run)

        Next child

        ' An empty marker paragraph gets placeholder text so that a run exists. That run is later
        ' passed to PutTextInParagraph for each heading, and its position decides which inlines
        ' are moved into each heading.
        If IsNothing(theRun) Then

            ClGemBoxInAPI.PutTextInParagraph(TheParagraph, "STARTCHAPTERBOOKMARK", document, Nothing, "")

            For Each child As Element In TheParagraph.GetChildElements(True, ElementType.Run)

                theRun = CType(child, Run)

            Next child

        End If


        ' Sheet 0 holds one row per WBS entry: the hex index in column 220, the item number in
        ' column 0, a BoQ flag in column 221 and an estimate row number in column 226. Sheet 1 is
        ' read at that estimate row.
        Dim ThewbBook As IWorkbook = frmEstimate.wbViewBoQ.ActiveWorkbook
        Dim MainSheet As IValues = CType(ThewbBook.Worksheets(0), IValues)
        Dim EstimSheet As IValues = CType(ThewbBook.Worksheets(1), IValues)

        Dim sh As Integer = 0


        ' If row 3 of the index column is empty, the data scan goes down to row 2. Otherwise it
        ' stops at row 3, which also enables the root-level document below and one extra allowed
        ' chapter level.
        If IsNothing(MainSheet(3, 220)) Then
            sh = 2
        Else
            sh = 3
        End If


        If sh = 3 Then

            Dim FirstAddCounter As Integer = 1

            ' The root document is inserted once, before any chapter, and only when documents are
            ' included for the WBS.
            If (ds.IncudeDocuments = IncludeDocumentsValues.WbsAndMinutes Or ds.IncudeDocuments = IncludeDocumentsValues.Wbs) Then

                ' Gives "001" followed by 21 zeros, a 24-character index that is used as the root
                ' entry in the BOQ table.
                Dim RootHexIndex As String = "001".PadRight(24, "0"c)

                ' Selects the '_Document' free column of the BOQ row with this hex index in the
                ' current progress statement. The Anydocument column holds the stored file bytes.
                Dim DocumentWhereClause As String = "WHERE ProgressStatementItBelongs = @ProgressStatement AND ColumnID = '_Document' AND BOQHexIndex = @HexIndex"

                Dim acomm As System.Data.SQLite.SQLiteCommand = New System.Data.SQLite.SQLiteCommand("Select Anydocument,TextValue from BOQ b Inner Join DataBoQFreeCols d ON b.RowID = d.IDInBoQ " & DocumentWhereClause, estimate.EstimateConnection)
                acomm.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                acomm.Parameters.AddWithValue("@HexIndex", RootHexIndex)
                Dim adapt As System.Data.SQLite.SQLiteDataAdapter = New System.Data.SQLite.SQLiteDataAdapter(acomm)
                Dim dt As New DataTable

                adapt.Fill(dt)

                Dim rowcount As Integer = dt.Rows.Count

                ' A document is used only when exactly one row matches; no row or several rows
                ' leave this step with nothing inserted.
                If rowcount = 1 Then

                    Dim DocumentBlob As Byte() = dt.Rows(0)("Anydocument")
                    Dim ResultingTemp1 As String = frmEstimate.MyAPI.GetQdvTempFileName("docx", "QDVtemp_", False)


                    ' An empty blob is not written, but the temporary name is still passed on to
                    ' InsertDocumentInSection below.
                    If DocumentBlob.Length > 0 Then

                        estimate.MyAPI.MyBlobManager.ByteArrayToFile(DocumentBlob, ResultingTemp1)

                    End If

                    If ResultingTemp1 <> "" Then

                        ' The document goes at RunIndex - 1, before the marker paragraph. RunIndex
                        ' then moves by FirstAddCounter - 1. For example, a counter left at 1
                        ' keeps RunIndex unchanged, while a counter of 4 moves RunIndex by 3 so
                        ' that it points at the marker paragraph again.
                        InsertDocumentInSection(ResultingTemp1, TheSection, RunIndex - 1, FirstAddCounter, "", "", -1, "", 0)
                        RunIndex += FirstAddCounter - 1
                        File.Delete(ResultingTemp1) ' Delete the file when it becomes useless

                    End If

                End If

            End If

        End If



        Dim oNlst As ListStyle = Nothing ' Is a reference to the numbering list belonging to this document
        Dim StartAtlevel As Integer = 0 ' As the numbering may begin at any outline level we shall determine wich one it is and store it in this variable

        ' GetNumberingRule returns the numbering list found near the marker paragraph, if any, and
        ' sets StartAtlevel. Both values are used for each heading to choose its list level.
        oNlst = GetNumberingRule(TheSection, TheSection.Blocks.IndexOf(TheParagraph), ds.StartWithHeading, StartAtlevel)

        ' The flag stays set for the whole loop and is cleared again just before the method
        ' returns.
        If ds.AddAppendixes > 0 Then
            GetTrackOfChaptersInAppendixes = True
        End If

        Dim NbParagraphsAdded As Integer = 0
        ' Rows are read from the bottom up, and each heading is inserted directly after the marker
        ' paragraph. Each new chapter therefore pushes the earlier ones down, and the final
        ' document shows the rows in sheet order. Rows with an empty index cell are skipped.
        For j As Integer = 65535 To sh Step -1
            If Not IsNothing(MainSheet(j, 220)) Then

                ' MyOwnBookmark is increased once for each non-empty row, including rows later
                ' rejected by the level filter. The bookmark numbers therefore count rows from the
                ' bottom.
                MyOwnBookmark += 1

                Dim AHexIndex As String = Trim(MainSheet(j, 220).Text)


                Dim lev As Integer = GetLevel(AHexIndex)


                ' When the scan starts at row 3, one more level is allowed. For example, with
                ' InsertWBSChapters = 2, levels up to 3 are kept when sh = 3, but only levels up
                ' to 2 when sh = 2.
                If lev <= IIf(sh = 3, ds.InsertWBSChapters + 1, ds.InsertWBSChapters) Then


                    Dim pNumber As String = ""
                    If Not IsNothing(MainSheet(j, 0)) Then
                        pNumber = Trim(MainSheet(j, 0).Text)

                    End If


                    Dim LocalCaption As String = GetLocalizedDescription(AHexIndex)

                    Dim CorrectCaption As String = ""


                    ' With IncludeItems set, a row numbered "1.2" whose description is "Walls"
                    ' gives the caption "1.2 - Walls"; otherwise the caption is just "Walls".
                    If ds.IncludeItems Then

                        CorrectCaption = pNumber & " - " & LocalCaption
                    Else
                        CorrectCaption = LocalCaption
                    End If

                    MyOwnBookmarkText = CorrectCaption


                    Dim possibleAppendixPath As String = ""
                    Dim possibleAppendixTitle As String = ""
                    Dim possibleAppendixBookmark As String = ""
                    Dim possibleVariousDocArray As String() = Nothing

                    Dim finalPossibleVariousDocString As String = ""

                    ' An appendix is looked up only when appendixes are enabled and a WBS path
                    ' field with a positive column position is configured.
                    If ds.AddAppendixes > 0 Then

                        If (ds.AppendixPathFieldWBS <> "") And (PositionOfAppendixPathFieldWBSColumn > 0) Then

                            Dim EstimateRow As Integer = 0


                            If Not IsNothing(MainSheet(j, 226)) Then
                                ' Column 226 holds a 1-based estimate row, turned here into a
                                ' 0-based row for EstimSheet. A value of 8 reads row 7, and a
                                ' value of 1 or an empty cell leaves 0, which skips the appendix.
                                EstimateRow = CInt(MainSheet(j, 226).Number - 1)
                            End If


                            If EstimateRow > 0 Then
                                If Not IsNothing(EstimSheet(EstimateRow, PositionOfAppendixPathFieldWBSColumn)) Then

                                    possibleAppendixPath = Trim(EstimSheet(EstimateRow, PositionOfAppendixPathFieldWBSColumn).Text)


                                    ' The raw cell text is split into an array of document paths
                                    ' plus a string. That string replaces the path and decides
                                    ' whether an appendix entry is recorded.
                                    SplitAppendixesAndKeepInPlace(possibleAppendixPath, possibleVariousDocArray, finalPossibleVariousDocString)
                                    possibleAppendixPath = finalPossibleVariousDocString

                                    If possibleAppendixPath <> "" Then

                                        If (ds.AppendixTitleFieldWBS <> "") And (PositionOfAppendixTitleFieldWBSColumn > 0) Then
                                            If Not IsNothing(EstimSheet(EstimateRow, PositionOfAppendixTitleFieldWBSColumn)) Then
                                                possibleAppendixTitle = Trim(EstimSheet(EstimateRow, PositionOfAppendixTitleFieldWBSColumn).Text)
                                            End If
                                        End If

                                        ' PushToAppendixArray returns the bookmark name used as
                                        ' the hyperlink target. The appendix link below needs this
                                        ' name to be non-empty.
                                        possibleAppendixBookmark = PushToAppendixArray(possibleAppendixTitle, possibleAppendixPath, "")

                                    End If

                                End If
                            End If
                        End If
                    End If

                    ' Each heading starts with the marker paragraph's format, which is then
                    ' cleared further down before the heading style is applied.
                    Dim TheNewPar As Paragraph = New Paragraph(document)
                    TheNewPar.ParagraphFormat = TheParagraph.ParagraphFormat.Clone
                    ' sbm is the position of the last run found in the marker paragraph. Inlines
                    ' after it are moved into the new heading below.
                    Dim sbm As Integer = TheParagraph.Inlines.IndexOf(theRun)


                    ' The heading text gets its own bookmark, named "QDVBmk" plus the row counter;
                    ' for example, the 5th non-empty row from the bottom gets "QDVBmk5".
                    ClGemBoxInAPI.PutTextInParagraph(TheNewPar, CorrectCaption, document, theRun, "QDVBmk" & MyOwnBookmark.ToString)

                    Dim ccol As Integer = sbm + 1
                    Dim AnInline As Inline

                    ' Removing at ccol shifts the following inlines left, so ccol stays fixed
                    ' while the count shrinks, and the final inline of the marker paragraph is
                    ' never moved. For example, with 5 inlines and sbm = 1, the inlines at
                    ' positions 2 and 3 move, and the loop stops when 3 remain.
                    While ccol < TheParagraph.Inlines.Count - 1


                        AnInline = TheParagraph.Inlines(ccol)
                        TheParagraph.Inlines.RemoveAt(ccol)
                        TheNewPar.Inlines.Add(AnInline)

                    End While


                    ' lstment picks the heading style. With StartWithHeading = 1, a level-2 row
                    ' gets Heading1 and a level-3 row gets Heading2; with StartWithHeading = 2, a
                    ' level-2 row gets Heading2.
                    Dim lstment = ds.StartWithHeading + (lev - 2)


                    ' Formatting copied from the marker paragraph and its runs is cleared, so the
                    ' heading takes its look only from the style set next.
                    TheNewPar.ParagraphFormat.ClearFormatting

                    For Each child As Element In TheNewPar.GetChildElements(True, ElementType.Run)

                        Dim theRun2 As Run = CType(child, Run)
                        theRun2.CharacterFormat.ClearFormatting
                    Next child
                    Select Case lstment

                        Case 1
                            TheNewPar.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading1)
                        Case 2
                            TheNewPar.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading2)
                        Case 3
                            TheNewPar.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading3)
                        Case 4
                            TheNewPar.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading4)
                        Case 5
                            TheNewPar.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading5)
                        Case 6
                            TheNewPar.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading6)
                        Case 7
                            TheNewPar.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading7)
                        Case 8
                            TheNewPar.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading8)
                        Case 9
                            TheNewPar.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading9)
                        Case Else
                            ' Values of lstment outside 1 to 9, such as 0 or 10, use the style at
                            ' index 10 of the document's style collection.
                            TheNewPar.ParagraphFormat.Style = document.Styles(10)
                    End Select

                    If Not IsNothing(oNlst) Then

                        Dim Applynumbering As Boolean = False

                        ' APossibleLevel is the list level matching this heading. For lev = 2 and
                        ' StartWithHeading = 1 it is 0; for lev = 3 and StartWithHeading = 2 it is
                        ' 2.
                        Dim APossibleLevel As Integer = (lev - 1) + (ds.StartWithHeading - 1) - 1

                        If APossibleLevel >= 0 Then
                            If APossibleLevel <= oNlst.ListLevelFormats.Count - 1 Then
                                ' When the matching list level has NumberStyle.None, the flag is
                                ' set and the list style is not attached. The heading then stays
                                ' unnumbered.
                                If oNlst.ListLevelFormats.Item(APossibleLevel).NumberStyle = NumberStyle.None Then
                                    Applynumbering = True
                                End If
                            End If
                        End If


                        If Not Applynumbering Then

                            TheNewPar.ListFormat.Style = oNlst

                            ' The list level is raised by how far this row sits below
                            ' StartAtlevel. For example, StartAtlevel = 2 and lev = 4 add 2, while
                            ' rows at or above StartAtlevel keep the level set by the style.
                            If lev - StartAtlevel > 0 Then
                                TheNewPar.ListFormat.ListLevelNumber += lev - StartAtlevel
                            End If
                        End If

                    End If

                    ' The heading takes position RunIndex + 1. All further blocks of this chapter
                    ' are placed after it, at RunIndex + AddCounter.
                    TheSection.Blocks.Insert(RunIndex + 1, TheNewPar)

                    ' AddCounter counts the blocks this chapter has placed after RunIndex,
                    ' starting with the heading itself.
                    Dim AddCounter As Integer = 1

                    ' First let us put an appendix

                    If ds.AppendixText <> "" And possibleAppendixPath <> "" And possibleAppendixTitle <> "" And possibleAppendixBookmark <> "" Then

                        Dim AnAppPar As New Paragraph(document)
                        AnAppPar.ParagraphFormat = TheParagraph.ParagraphFormat.Clone

                        Dim theRunappendix As Run = Nothing

                        theRunappendix = New Run(document)

                        ' Each "#" in AppendixText is replaced by the title; "See appendix #" with
                        ' title "Plan A" becomes "See appendix Plan A".
                        theRunappendix.Text = ds.AppendixText.Replace("#", possibleAppendixTitle)

                        ' The hyperlink targets the bookmark name returned by PushToAppendixArray
                        ' rather than a file or web address.
                        Dim aHyperLink As New Hyperlink(document, possibleAppendixBookmark, "")
                        aHyperLink.IsBookmarkLink = True

                        theRunappendix.CharacterFormat.Style = document.Styles.Item("Hyperlink")


                        aHyperLink.DisplayInlines.Add(theRunappendix)


                        AnAppPar.Inlines.Add(aHyperLink)
                        AnAppPar.ParagraphFormat.Alignment = GemBox.Document.HorizontalAlignment.Left


                        ' AddCounter is increased before the insert, so the link lands right after
                        ' the heading, at RunIndex + 2.
                        AddCounter += 1
                        TheSection.Blocks.Insert(RunIndex + AddCounter, AnAppPar)

                    End If

                    ' Document inclusion for WBS rows: first the paths split out of the appendix
                    ' cell, then the document stored in the database for this hex index.
                    If ds.IncudeDocuments = IncludeDocumentsValues.WbsAndMinutes Or ds.IncudeDocuments = IncludeDocumentsValues.Wbs Then


                        If Not IsNothing(possibleVariousDocArray) Then

                            For addi As Integer = 0 To UBound(possibleVariousDocArray, 1)

                                ' Each call receives RunIndex + 1 and the current AddCounter.
                                ' Later blocks of this chapter are placed at RunIndex +
                                ' AddCounter.
                                InsertDocumentInSection(possibleVariousDocArray(addi), TheSection, RunIndex + 1, AddCounter, "", "", -1, "", 0)

                            Next addi

                        End If

                        ' This is the same lookup as for the root entry, but keyed on this row's
                        ' hex index.
                        Dim DocumentWhereClause As String = "WHERE ProgressStatementItBelongs = @ProgressStatement AND ColumnID = '_Document' AND BOQHexIndex = @HexIndex"

                        Dim acomm As System.Data.SQLite.SQLiteCommand = New System.Data.SQLite.SQLiteCommand("Select Anydocument,TextValue from BOQ b Inner Join DataBoQFreeCols d ON b.RowID = d.IDInBoQ " & DocumentWhereClause, estimate.EstimateConnection)
                        acomm.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                        acomm.Parameters.AddWithValue("@HexIndex", AHexIndex)
                        Dim adapt As System.Data.SQLite.SQLiteDataAdapter = New System.Data.SQLite.SQLiteDataAdapter(acomm)
                        Dim dt As New DataTable

                        adapt.Fill(dt)
                        adapt.Dispose()
                        acomm.Dispose()

                        Dim rowcount As Integer = dt.Rows.Count

                        ' As for the root entry, only an exact single match is used.
                        If rowcount = 1 Then

                            Dim DocumentBlob As Byte() = dt.Rows(0)("Anydocument")
                            Dim ResultingTemp1 As String = frmEstimate.MyAPI.GetQdvTempFileName("docx", "QDVtemp_", False)


                            If DocumentBlob.Length > 0 Then

                                estimate.MyAPI.MyBlobManager.ByteArrayToFile(DocumentBlob, ResultingTemp1)

                            End If

                            If ResultingTemp1 <> "" Then

                                InsertDocumentInSection(ResultingTemp1, TheSection, RunIndex + 1, AddCounter, "", "", -1, "", 0)
                                File.Delete(ResultingTemp1) ' Delete the file when it becomes useless


                            End If

                        End If

                        dt.Dispose()

                    End If

                    ' A fresh buffer is allocated for each chapter and filled from the minute
                    ' tables below.
                    Dim MinuteDocumentPaths(10000) As String

                    Dim MinuteCount As Integer = 0


                    ' Minutes are processed when the minute setting is All or Groups, or when
                    ' document inclusion covers minutes. Otherwise the chapter gets one empty
                    ' paragraph.
                    If ds.IncludeMinutes = IncludeMinutesValues.All Or ds.IncludeMinutes = IncludeMinutesValues.Groups Or ds.IncudeDocuments = IncludeDocumentsValues.Minutes Or ds.IncudeDocuments = IncludeDocumentsValues.WbsAndMinutes Then

                        Dim IsBoqLine As Boolean = False

                        ' Only rows whose column 221 holds a non-zero number carry BoQ lines.
                        ' Other rows only get the optional paragraph after the branch.
                        If Not IsNothing(MainSheet(j, 221)) Then

                            If MainSheet(j, 221).Number <> 0 Then

                                IsBoqLine = True

                            End If

                        End If

                        If IsBoqLine Then

                            Dim PopAddCounter As Integer = 0

                            Dim AnotherDocument As Boolean = False

                            ' Each key is a column ID. GetRowInfo fills each key's value with a
                            ' dictionary from line index to cell value, which is later read as
                            ' ColsToExtract(key)(line).
                            Dim ColsToExtract As New Dictionary(Of String, Dictionary(Of Integer, Object))

                            Dim LinesDownBoQ As Integer

                            ' A non-zero minute setting builds full tables from the pattern. A
                            ' zero setting takes the Else branch, which only inserts embedded
                            ' documents and appendixes line by line.
                            If ds.IncludeMinutes <> 0 Then
                                For Each xcol As String In ds.PatternMinutes.ColumnID
                                    If xcol <> "" Then

                                        If Not ColsToExtract.ContainsKey(xcol) Then
                                            ColsToExtract.Add(xcol, Nothing)
                                        End If

                                        ' "Description" and "Unit" in the pattern also pull in the
                                        ' fields mapped to them, when those fields are set, so
                                        ' both names can be resolved.
                                        Select Case xcol

                                            Case "Description"

                                                If DescriptionField <> "" Then
                                                    If Not ColsToExtract.ContainsKey(DescriptionField) Then
                                                        ColsToExtract.Add(DescriptionField, Nothing)
                                                    End If
                                                End If


                                            Case "Unit"

                                                If UnitField <> "" Then
                                                    If Not ColsToExtract.ContainsKey(UnitField) Then
                                                        ColsToExtract.Add(UnitField, Nothing)
                                                    End If
                                                End If

                                        End Select


                                    End If

                                Next xcol

                                ' These columns are always fetched because the loop below reads
                                ' EmbeddedWord and LineNumber, and PopulateTableFromMinute
                                ' receives the whole dictionary.
                                If Not ColsToExtract.ContainsKey("Quantity") Then
                                    ColsToExtract.Add("Quantity", Nothing)
                                End If
                                If Not ColsToExtract.ContainsKey("FreeField") Then
                                    ColsToExtract.Add("FreeField", Nothing)
                                End If
                                If Not ColsToExtract.ContainsKey("IsGroupHeader") Then
                                    ColsToExtract.Add("IsGroupHeader", Nothing)
                                End If
                                If Not ColsToExtract.ContainsKey("EmbeddedWord") Then
                                    ColsToExtract.Add("EmbeddedWord", Nothing)
                                End If
                                If Not ColsToExtract.ContainsKey("LineNumber") Then
                                    ColsToExtract.Add("LineNumber", Nothing)
                                End If
                                If Not ColsToExtract.ContainsKey("SetVisibility") Then
                                    ColsToExtract.Add("SetVisibility", Nothing)
                                End If
                                If Not ColsToExtract.ContainsKey("SetDepth") Then
                                    ColsToExtract.Add("SetDepth", Nothing)
                                End If
                                If Not ColsToExtract.ContainsKey("ReferenceToInternalArticle") Then
                                    ColsToExtract.Add("ReferenceToInternalArticle", Nothing)
                                End If
                                If Not ColsToExtract.ContainsKey("WBS_HexIndex") Then
                                    ColsToExtract.Add("WBS_HexIndex", Nothing)
                                End If

                                AddAppendixFieldsIfNeeded(ColsToExtract)

                                ' Here we inject the definition of an appendix column in our function call
                                LinesDownBoQ = estimate.GetRowInfo(AHexIndex, -1, -1, ColsToExtract,
                                                                       (ds.IncludeMinutes = IncludeMinutesValues.Groups),
                                                                       False, False, True,
                                                                       QDAPI.Estimate.KindAndNames.HexIndex, False, 0, False, False, False)
                                ' Each pass fills one fresh copy of the pattern table, starting
                                ' from the line after the last stop. A table is split wherever an
                                ' embedded document is inserted between two pieces.
                                Do
                                    Dim newTable As Table = ds.PatternMinutes.Pattern.Clone(True)
                                    Dim TableWasEmpty As Boolean = False

                                    Dim myoBJ As String() = Nothing

                                    ' PopulateTableFromMinute returns -1 to stop without
                                    ' inserting, 0 when the lines are exhausted, or the index of
                                    ' the line where it paused. That index is used below to look
                                    ' up that line's embedded document.
                                    PopAddCounter = PopulateTableFromMinute(newTable, AHexIndex, PopAddCounter + 1, ColsToExtract,
                                                                            LinesDownBoQ, False, 0, 1, myoBJ)


                                    If Not IsNothing(myoBJ) Then
                                        ' Paths are collected only while fewer than 1000 are held,
                                        ' and blank entries are ignored. MinuteDocumentPaths has 10001 slots, 0
                                        ' to 10000.
                                        If MinuteCount < 1000 Then
                                            For zi As Integer = 0 To UBound(myoBJ, 1)


                                                If myoBJ(zi).Trim <> "" Then

                                                    MinuteDocumentPaths(MinuteCount) = myoBJ(zi)

                                                    MinuteCount += 1

                                                End If


                                            Next
                                        End If
                                    End If

                                    ' On -1 the current table is dropped and the loop ends. Paths
                                    ' already collected for this chapter stay in the buffer and
                                    ' are not inserted.
                                    If PopAddCounter = -1 Then Exit Do


                                    ' After an embedded document has just been inserted, no
                                    ' leading empty paragraph is added before the next piece of
                                    ' the table.
                                    If ds.AddCRBeforeTable And (Not AnotherDocument) Then
                                        AddCounter += 1
                                        Dim PicPar As New Paragraph(document)
                                        PicPar.ParagraphFormat = TheParagraph.ParagraphFormat.Clone

                                        TheSection.Blocks.Insert(RunIndex + AddCounter, PicPar)
                                    End If

                                    ' When the table paused at a line, it is not the last piece,
                                    ' so the pattern's total row is removed; only the final piece
                                    ' keeps it.
                                    If PopAddCounter > 0 Then

                                        If ds.PatternMinutes.HasTotalLine Then

                                            newTable.Rows.RemoveAt(newTable.Rows.Count - 1)

                                        End If

                                    Else

                                        ' A final piece whose only row is the header has no data,
                                        ' so it is not inserted.
                                        If ds.PatternMinutes.HasHeader Then
                                            If newTable.Rows.Count = 1 Then

                                                TableWasEmpty = True

                                            End If
                                        End If

                                    End If

                                    ' If the filled table's last row has more than one cell but a
                                    ' different cell count than the pattern's last row, the piece
                                    ' is treated as empty and skipped.
                                    Dim CellCo As Integer = GetColumnCountOfLastRow(newTable)

                                    If CellCo > 1 Then
                                        If CellCo <> GetColumnCountOfLastRow(ds.PatternMinutes.Pattern) Then
                                            TableWasEmpty = True
                                        End If
                                    End If

                                    If Not TableWasEmpty Then

                                        AddCounter += 1
                                        TheSection.Blocks.Insert(RunIndex + AddCounter, newTable)
                                        If ds.AddCRAfterTable Then
                                            AddCounter += 1
                                            Dim PicPar As New Paragraph(document)
                                            PicPar.ParagraphFormat = TheParagraph.ParagraphFormat.Clone

                                            TheSection.Blocks.Insert(RunIndex + AddCounter, PicPar)
                                        End If

                                    End If



                                    ' The flag is cleared before the embedded document of the
                                    ' paused line is looked at, so it only reflects an insertion
                                    ' made in this pass.
                                    AnotherDocument = False

                                    ' With 0 all lines are done and the last piece has been
                                    ' placed, so the loop ends here.
                                    If PopAddCounter = 0 Then Exit Do


                                    ' This can be a table, a document or a paragraph
                                    If ds.PatternMinutes.DocumentsStayInTables = False Then


                                        ' When documents are not kept inside tables, an "x" in the
                                        ' EmbeddedWord cell of the paused line inserts that line's
                                        ' stored Word file between the table pieces.
                                        If ColsToExtract("EmbeddedWord")(PopAddCounter).ToString.ToLower = "x" Then

                                            Dim ResultingTemp1 As String = frmEstimate.MyAPI.GetQdvTempFileName("docx", "QDVtemp_", False)

                                            Dim ALineNumber As Integer = ColsToExtract("LineNumber")(PopAddCounter)

                                            ' The blob is read by hex index and the line's own
                                            ' number, not by its position in the dictionary.
                                            Dim EmbeddedWordBlob As Byte() = estimate.GetRowInfoBlob(AHexIndex, ALineNumber, "EmbeddedWord", Nothing)

                                            If Not IsNothing(EmbeddedWordBlob) Then

                                                If EmbeddedWordBlob.Length > 0 Then

                                                    estimate.MyAPI.MyBlobManager.ByteArrayToFile(EmbeddedWordBlob, ResultingTemp1)

                                                    ' The return value sets AnotherDocument, which
                                                    ' suppresses the leading empty paragraph of the next
                                                    ' table piece.
                                                    AnotherDocument = InsertDocumentInSection(ResultingTemp1, TheSection, RunIndex + 1, AddCounter, "", "", -1, AHexIndex, ALineNumber)

                                                End If

                                            End If

                                            ' File.Delete raises no error for a missing file, so
                                            ' this also runs when no blob was written.
                                            File.Delete(ResultingTemp1) ' Delete the file when it becomes useless


                                        End If


                                        Dim c As Integer = 0

                                        ' Every slot of MinuteDocumentPaths is scanned and cleared after use, so
                                        ' each collected document is inserted only once.
                                        Do



                                            ' Each collected path is first loaded with GemBox only
                                            ' as a test; the loaded model is discarded. A missing
                                            ' or unreadable file becomes an error line in the
                                            ' document instead of stopping the whole report.
                                            If MinuteDocumentPaths(c) <> "" Then

                                                Dim ErrStr3 As String = ""

                                                Try

                                                    If System.IO.File.Exists(MinuteDocumentPaths(c)) Then
                                                        GemBox.Document.DocumentModel.Load(MinuteDocumentPaths(c), GemBox.Document.LoadOptions.DocxDefault)
                                                    Else
                                                        ErrStr3 = My.Resources.Resources.CannotReadDocument & " " & MinuteDocumentPaths(c)
                                                        GlobalErrorWasMet = True
                                                    End If

                                                Catch ex As Exception
                                                    ErrStr3 = My.Resources.Resources.CannotReadDocument & " " & MinuteDocumentPaths(c) & " " & ex.Message
                                                    GlobalErrorWasMet = True
                                                End Try

                                                If ErrStr3 = "" Then

                                                    ' Insert document

                                                    AnotherDocument = InsertDocumentInSection(MinuteDocumentPaths(c), TheSection, RunIndex + 1, AddCounter, "", "", -1, "", 0)

                                                Else


                                                    ' Carriage returns, line feeds and tabs are stripped
                                                    ' so that the exception text fits in a single
                                                    ' paragraph run.
                                                    ErrStr3 = ClGemBoxInAPI.RemoveChar13and10and9(ErrStr3)


                                                    AddCounter += 1
                                                    Dim PicPar As New Paragraph(document)
                                                    PicPar.ParagraphFormat = TheParagraph.ParagraphFormat.Clone

                                                    Dim Arun As Run = New Run(document)
                                                    Arun.Text = ErrStr3
                                                    PicPar.Inlines.Add(Arun)

                                                    TheSection.Blocks.Insert(RunIndex + AddCounter, PicPar)


                                                End If

                                                MinuteDocumentPaths(c) = ""

                                            End If

                                            c += 1
                                        Loop Until c > 10000
                                        ' The count is reset together with the cleared slots, so
                                        ' the next piece can collect up to 1000 paths again.
                                        MinuteCount = 0
                                    End If


                                Loop


                            Else

                                ' This branch adds only the columns it reads: EmbeddedWord,
                                ' IsGroupHeader, LineNumber and the appendix fields.
                                If Not ColsToExtract.ContainsKey("EmbeddedWord") Then
                                    ColsToExtract.Add("EmbeddedWord", Nothing)
                                End If
                                If Not ColsToExtract.ContainsKey("IsGroupHeader") Then
                                    ColsToExtract.Add("IsGroupHeader", Nothing)
                                End If
                                If Not ColsToExtract.ContainsKey("LineNumber") Then
                                    ColsToExtract.Add("LineNumber", Nothing)
                                End If

                                AddAppendixFieldsIfNeeded(ColsToExtract)

                                LinesDownBoQ = estimate.GetRowInfo(AHexIndex, -1, -1, ColsToExtract,
                                                                       (ds.IncludeMinutes = IncludeMinutesValues.Groups),
                                                                       False, False, True,
                                                                       QDAPI.Estimate.KindAndNames.HexIndex, False, 0, False, False, False)

                                ' ccol is reused here as the index of the BoQ line, running from 0
                                ' to LinesDownBoQ - 1.
                                For ccol = 0 To LinesDownBoQ - 1

                                    If ColsToExtract("EmbeddedWord")(ccol).ToString.ToLower = "x" Then

                                        Dim ResultingTemp1 As String = frmEstimate.MyAPI.GetQdvTempFileName("docx", "QDVtemp_", False)

                                        Dim ALineNumber As Integer = ColsToExtract("LineNumber")(ccol)

                                        Dim EmbeddedWordBlob As Byte() = estimate.GetRowInfoBlob(AHexIndex, ALineNumber, "EmbeddedWord", Nothing)

                                        If Not IsNothing(EmbeddedWordBlob) Then

                                            If EmbeddedWordBlob.Length > 0 Then

                                                estimate.MyAPI.MyBlobManager.ByteArrayToFile(EmbeddedWordBlob, ResultingTemp1)

                                                ' Within this branch IncludeMinutes is 0, so the
                                                ' offset is always 1 and documents go at RunIndex +
                                                ' 1, like the other insertions.
                                                Dim DocumentOffset As Integer = 0
                                                If ds.IncludeMinutes = 0 Then
                                                    DocumentOffset = 1
                                                End If

                                                AnotherDocument = InsertDocumentInSection(ResultingTemp1, TheSection, RunIndex + DocumentOffset, AddCounter, "", "", -1, AHexIndex, ALineNumber)

                                            End If

                                        End If

                                        File.Delete(ResultingTemp1) ' Delete the file when it becomes useless

                                    End If

                                    ' Minute lines get their own appendixes when a minute path
                                    ' field is configured and was fetched.
                                    If ds.AddAppendixes > 0 AndAlso ds.AppendixPathFieldMinutes <> "" AndAlso ColsToExtract.ContainsKey(ds.AppendixPathFieldMinutes) Then

                                        Dim AppendixColumn As QDAPI.ColumnDefiner = Nothing
                                        ' The column definition is looked up to check the field
                                        ' format; only text fields are read, and other formats add
                                        ' nothing.
                                        AppendixColumn = VarcolsMinutes(ds.AppendixPathFieldMinutes)

                                        If ColsToExtract(ds.AppendixPathFieldMinutes)(ccol) IsNot Nothing Then

                                            Select Case AppendixColumn.FieldFormat

                                                Case Ixdaza.CommonApi.FieldFormat.Text

                                                    Dim MinuteAppendixPath As String = ""
                                                    Dim MinuteAppendixTitle As String = ""
                                                    Dim MinuteDocArray As String() = Nothing
                                                    Dim MinuteDocString As String = ""

                                                    MinuteAppendixPath = ColsToExtract(ds.AppendixPathFieldMinutes)(ccol).ToString

                                                    If MinuteAppendixPath <> "" Then
                                                        SplitAppendixesAndKeepInPlace(MinuteAppendixPath, MinuteDocArray, MinuteDocString)
                                                        MinuteAppendixPath = MinuteDocString
                                                    End If

                                                    ' The title is read only from a text-format title
                                                    ' field. When no title is found, "#" in AppendixText
                                                    ' is replaced by an empty string.
                                                    If ds.AppendixTitleFieldMinutes <> "" AndAlso ColsToExtract.ContainsKey(ds.AppendixTitleFieldMinutes) Then
                                                        AppendixColumn = VarcolsMinutes(ds.AppendixTitleFieldMinutes)
                                                        If ColsToExtract(ds.AppendixTitleFieldMinutes)(ccol) IsNot Nothing Then
                                                            Select Case AppendixColumn.FieldFormat
                                                                Case Ixdaza.CommonApi.FieldFormat.Text
                                                                    MinuteAppendixTitle = ColsToExtract(ds.AppendixTitleFieldMinutes)(ccol).ToString
                                                            End Select
                                                        End If
                                                    End If

                                                    ' Each split path is load-tested and inserted, or
                                                    ' reported as an error paragraph, in the same way as
                                                    ' the paths collected from minute tables.
                                                    If Not IsNothing(MinuteDocArray) Then

                                                        For addi As Integer = 0 To UBound(MinuteDocArray, 1)

                                                            Dim ErrStr4 As String = ""

                                                            Try

                                                                If System.IO.File.Exists(MinuteDocArray(addi)) Then
                                                                    GemBox.Document.DocumentModel.Load(MinuteDocArray(addi), GemBox.Document.LoadOptions.DocxDefault)
                                                                Else
                                                                    ErrStr4 = My.Resources.Resources.CannotReadDocument & " " & MinuteDocArray(addi)
                                                                    GlobalErrorWasMet = True
                                                                End If

                                                            Catch ex As Exception
                                                                ErrStr4 = My.Resources.Resources.CannotReadDocument & " " & MinuteDocArray(addi) & " " & ex.Message
                                                                GlobalErrorWasMet = True
                                                            End Try

                                                            If ErrStr4 = "" Then

                                                                ' Insert document

                                                                AnotherDocument = InsertDocumentInSection(MinuteDocArray(addi), TheSection, RunIndex + 1, AddCounter, "", "", -1, "", 0)

                                                            Else

                                                                ErrStr4 = ClGemBoxInAPI.RemoveChar13and10and9(ErrStr4)

                                                                AddCounter += 1
                                                                Dim PicPar As New Paragraph(document)
                                                                PicPar.ParagraphFormat = TheParagraph.ParagraphFormat.Clone

                                                                Dim Arun As Run = New Run(document)
                                                                Arun.Text = ErrStr4
                                                                PicPar.Inlines.Add(Arun)

                                                                TheSection.Blocks.Insert(RunIndex + AddCounter, PicPar)

                                                            End If

                                                            ' The entry is cleared once it has been handled.
                                                            MinuteDocArray(addi) = ""

                                                        Next addi

                                                    End If

                                                    ' Unlike the WBS appendix, this link needs only a
                                                    ' non-empty path, not a title.
                                                    If MinuteAppendixPath <> "" Then

                                                        possibleAppendixBookmark = PushToAppendixArray(MinuteAppendixTitle, MinuteAppendixPath, "")

                                                        AddCounter += 1
                                                        Dim AnAppPar As New Paragraph(document)
                                                        AnAppPar.ParagraphFormat = TheParagraph.ParagraphFormat.Clone

                                                        Dim theRunappendix As Run = New Run(document)
                                                        theRunappendix.Text = ds.AppendixText.Replace("#", MinuteAppendixTitle)

                                                        Dim aHyperLink As New Hyperlink(document, possibleAppendixBookmark, "")
                                                        aHyperLink.IsBookmarkLink = True

                                                        theRunappendix.CharacterFormat.Style = document.Styles.Item("Hyperlink")

                                                        aHyperLink.DisplayInlines.Add(theRunappendix)

                                                        ' Line breaks before and after the hyperlink set it
                                                        ' apart from the surrounding content within the
                                                        ' paragraph.
                                                        AnAppPar.Inlines.Add(New SpecialCharacter(document, SpecialCharacterType.LineBreak))
                                                        AnAppPar.Inlines.Add(aHyperLink)
                                                        AnAppPar.ParagraphFormat.Alignment = GemBox.Document.HorizontalAlignment.Left
                                                        AnAppPar.Inlines.Add(New SpecialCharacter(document, SpecialCharacterType.LineBreak))

                                                        TheSection.Blocks.Insert(RunIndex + AddCounter, AnAppPar)

                                                    End If

                                            End Select

                                        End If

                                    End If

                                Next ccol

                            End If


                        Else
                            ' For rows without BoQ lines, the optional empty paragraph ends the
                            ' chapter.
                            If ds.AddCRAfterBranch Then
                                AddCounter += 1
                                Dim PicPar As New Paragraph(document)
                                PicPar.ParagraphFormat = TheParagraph.ParagraphFormat.Clone

                                TheSection.Blocks.Insert(RunIndex + AddCounter, PicPar)
                            End If
                        End If


                    Else

                        AddCounter += 1
                        ' Here we only insert one CR, disregarding AddCRBeforeTable and AddCRAfterTable
                        Dim PicPar As New Paragraph(document)
                        PicPar.ParagraphFormat = TheParagraph.ParagraphFormat.Clone
                        TheSection.Blocks.Insert(RunIndex + AddCounter, PicPar)

                    End If

                    ' NbParagraphsAdded totals the blocks counted by AddCounter across all
                    ' chapters.
                    NbParagraphsAdded = NbParagraphsAdded + AddCounter

                End If

            End If

        Next j

        ' The appendix tracking flag is cleared before returning so that later processing does not
        ' record chapters for appendixes.
        GetTrackOfChaptersInAppendixes = False
        ' The marker paragraph holding the bookmark is removed, leaving only the generated
        ' chapters in its place.
        RemoveCompleteParagraphOfBookmark(StartChaptersBookmark)

        ' An empty string means success to the caller.
        Return ""

    End Function


End Class

End Namespace
