' Turns a Word template (.docx or .docm) into a finished estimate document with GemBox and writes
' it as Word, PDF and/or XPS under a target path without suffix. The template is copied to a
' temporary file, loaded, mail-merged with the global variables, configured from the settings in
' its first section, and then filled by the class's helper methods. Those helpers share the class
' fields Document, ds, Appendixes and the flags reset at the top, so the resets must come first
' and the helpers must run in the order shown. Appendixes are then sorted and appended, the
' settings section is dropped, the table of contents is rebuilt and the outputs are saved. An
' empty string is returned on success, otherwise a message, and the macro to run is handed back
' through a ByRef parameter.
Imports System.Data.SQLite
Imports System.Globalization
Imports System.IO
Imports GemBox.Document

Namespace Quick_Devis.NET
Partial Friend Class GemBoxProcess

    ''' <summary>
    '''     Makes the assumption that the source file has been already checked if it exists. <br />
    '''     Toolbox form must use this function only when it exists a source file of the toll box <br />
    '''     Eventually duplicate the source file before modifying it and doing the GemBox process <br />
    ''' </summary>
    ''' <param name="SourceFile">Fully qualified template document path.</param>
    ''' <param name="TargetFileNoSuffix">Fully qualified target document path.</param>
    ''' <param name="RenderThroughWordAnyway">If the GemBox process fails to produce a PDF or a XPS file it must use MS Word to do it</param>
    ''' <param name="ExcecuteMacro">Content of the macro in the paramEditor if it exists at all. Empty string otherwise</param>
    ''' <returns>Error message is any or empty string</returns>
    Friend Function CreateGemBoxDocument(Myapi As QDAPI.Common, SourceFile As String, TargetFileNoSuffix As String,
                                         ByRef TargetFileIsAvailaible As Boolean, ByRef RenderThroughWordAnyway As Boolean,
                                         Optional ByRef ExcecuteMacro As String = "",
                                         Optional ForcedOutputFormat As OutputFormat = OutputFormat.None) As String

        Dim ErrMessage As String
        Dim GemBoxTempDocName As String

#Region "Check extension of document"

        ' The extension is lowercased, so ".DOCX" is accepted; it is kept in a shared field
        ' because it also names the temporary copy and the Word output when no format is forced.
        NaturalFileExtension = Path.GetExtension(SourceFile).ToLower

        Select Case NaturalFileExtension
            Case ".docx", ".docm"
            Case Else
                ' This return happens before any state is reset or any file is touched.
                Return String.Format("Extension: {0} is not supported!", NaturalFileExtension)
        End Select

#End Region

        'Initializes the list of sections to be inserted as appendixes at the end of the main body of work if requested

        NbOfPatternWBS = 0

        ' A fresh settings object per run keeps values read from a previous template from leaking
        ' into this one.
        ds = New DocumentSettings
        ds.ResetAll()
        ds.PatternMinutes.ResetAll()
        SettingsFound = False

        ' Rows 0 to 10000 and columns 0 to 5 are cleared, so the Appendixes array must be at least
        ' 10001 by 6; every later loop over it uses the same bounds, and an empty column 1 marks
        ' an unused row.
        For i = 0 To 10000
            Appendixes(i, 0) = ""
            Appendixes(i, 1) = ""
            Appendixes(i, 2) = ""
            Appendixes(i, 3) = ""
            Appendixes(i, 4) = ""
            Appendixes(i, 5) = ""
        Next i
        GetTrackOfChaptersInAppendixes = False

        'Initialize bookmark to be removed token
        MyOwnBookmark = 1000
        MyOwnBookmarkText = ""
        PositionInAppendixesArray = 0

        'Sets the token that ensures that we do not process the GemBox box tool twice
        GlobalErrorWasMet = False
        ' These flags are per run; GlobalErrorWasMet is read at the very end to choose between
        ' success and the generic error message.
        MessageMissingAppendixPosted = False
        TargetFileIsAvailaible = False
        WarningMessageSortKeyDisplayed = False

        PositionOfAppendixPathFieldWBSColumn = 0
        PositionOfAppendixTitleFieldWBSColumn = 0

        'This boring code eventually allows me to set, for the GemBox very nerdy tech problem fixed by the Gem-box tech problem  solved thanks to the very nerdy GemBox Tech division
        'https://www.gemboxsoftware.com/forum/gemboxdocument/mark-bookmark-has-been-renamed-as-hidden-as-the-result-of-hiding-the-referenced-text_101.html
        'Local version of the field is inserted in each file "of" BookmarksTable[]. It has to wait the end of the process to do that
        BookmarkTable = Nothing

        ' The temp root has no extension; each temp file below is formed by appending one to it.
        Dim GemBoxFinalTempRoot As String = frmEstimate.MyAPI.GetQdvTempFileName("tmp", "QDVtemp_", True)

        'Now we copy the document which is to be transformed, the original stays in place and unmodified. 
        GemBoxTempDocName = GemBoxFinalTempRoot & NaturalFileExtension

        'Clean-up: delete any eventually leftover temp file	which leave an open trace of a potential problem
        If File.Exists(GemBoxFinalTempRoot & NaturalFileExtension) Then
            ' A leftover that cannot be deleted aborts the whole run with the file name and the
            ' exception text, before the template is copied.
            Try
                File.Delete(GemBoxFinalTempRoot & NaturalFileExtension)

            Catch ex As Exception
                Return My.Resources.Resources.CannotRemFile & " " & GemBoxFinalTempRoot & NaturalFileExtension & vbCrLf &
                    vbCrLf &
                    ex.Message
            End Try
        End If

        If File.Exists(GemBoxFinalTempRoot & ".xps") Then
            Try
                File.Delete(GemBoxFinalTempRoot & ".xps")

            Catch ex As Exception
                Return My.Resources.Resources.CannotRemFile & " " & GemBoxFinalTempRoot & ".xps" & vbCrLf &
                    vbCrLf &
                    ex.Message
            End Try
        End If

        If File.Exists(GemBoxFinalTempRoot & ".pdf") Then
            Try
                File.Delete(GemBoxFinalTempRoot & ".pdf")

            Catch ex As Exception
                Return My.Resources.Resources.CannotRemFile & " " & GemBoxFinalTempRoot & ".pdf" & vbCrLf &
                    vbCrLf &
                    ex.Message
            End Try
        End If

        ' Previous outputs under these four names are removed, so the existence test after saving
        ' sees only files written in this run.
        If File.Exists(TargetFileNoSuffix & NaturalFileExtension) Then
            Try
                File.Delete(TargetFileNoSuffix & NaturalFileExtension)

            Catch ex As Exception
                Return My.Resources.Resources.CannotRemFile & " " & TargetFileNoSuffix & NaturalFileExtension & vbCrLf &
                    vbCrLf &
                    ex.Message
            End Try
        End If

        ' Both Word extensions are cleared, so a .docm source also removes an old .docx output and
        ' the reverse, and the existence test at the end cannot be fooled by the other Word
        ' format.
        Dim OtherWordExtension As String = If(NaturalFileExtension = ".docx", ".docm", ".docx")
        If File.Exists(TargetFileNoSuffix & OtherWordExtension) Then
            Try
                File.Delete(TargetFileNoSuffix & OtherWordExtension)
            Catch ex As Exception
                Return My.Resources.Resources.CannotRemFile & " " & TargetFileNoSuffix & OtherWordExtension & vbCrLf &
                    vbCrLf &
                    ex.Message
            End Try
        End If

        If File.Exists(TargetFileNoSuffix & ".xps") Then
            Try
                File.Delete(TargetFileNoSuffix & ".xps")
            Catch ex As Exception
                Return My.Resources.Resources.CannotRemFile & " " & TargetFileNoSuffix & ".xps" & vbCrLf &
                    vbCrLf &
                    ex.Message
            End Try
        End If

        If File.Exists(TargetFileNoSuffix & ".pdf") Then
            Try
                File.Delete(TargetFileNoSuffix & ".pdf")
            Catch ex As Exception
                Return My.Resources.Resources.CannotRemFile & " " & TargetFileNoSuffix & ".pdf" & vbCrLf &
                    vbCrLf &
                    ex.Message
            End Try
        End If

        'Copy the file to work with to the tempname
        ErrMessage = DuplicateDocuments(SourceFile, GemBoxTempDocName)
        ' DuplicateDocuments reports success with an empty string; any other text is returned as
        ' is, and the source file is never opened for writing.
        If ErrMessage <> "" Then
            Return ErrMessage
        End If

        'Open the document with GemBox
        Try

            ' DocxDefault load options are used for both .docx and .docm; a load failure is
            ' reported with the temp path rather than the source path.
            Document = DocumentModel.Load(GemBoxTempDocName, LoadOptions.DocxDefault)

        Catch ex As Exception
            Return My.Resources.Resources.CannotReadDocument & GemBoxTempDocName & vbCrLf &
                    vbCrLf &
                    ex.Message

        End Try

        ' Section 0 holds the settings and is removed before saving, so at least one more section
        ' must exist to carry content.
        If Document.Sections.Count < 2 Then
            Return My.Resources.Resources.MustHaveTwoSections
        End If

#Region "Try to process any merged fields"

        'Read language to use
        LanguageOfDocument = GetLanguageOfDocument()

        'Create a special table (row with columns, one column for each possible merged field name) to process GemBox merge fields
        GlobalVariablesTable = CreateMergedDataTable()

        ' When no variable table can be built, merging is skipped entirely and any merge fields
        ' stay in the document untouched.
        If Not IsNothing(GlobalVariablesTable) Then

            ' The search is recursive, so merge fields inside tables, headers or nested content
            ' are checked too.
            For Each CurrentField As Field In Document.GetChildElements(True, ElementType.Field)
                If CurrentField.FieldType = FieldType.MergeField Then
                    Dim MergeFieldText As String = CurrentField.GetInstructionText()

                    'Sometimes Gembox introduces the text, you have to remove the switch
                    If InStr(MergeFieldText, "\", CompareMethod.Binary) > 0 Then
                        ' Everything from the first backslash on is cut, so a text such as
                        ' "Estimate.Name \* MERGEFORMAT" becomes "Estimate.Name " before trimming.
                        MergeFieldText = Left(MergeFieldText, InStr(MergeFieldText, "\", CompareMethod.Binary) - 1)
                    End If

                    MergeFieldText = Trim(MergeFieldText)

                    'Be careful, a merged field string may contain one or several inner merged fields but this is not the identification case for a variable name.
                    'Check in the quick devis variables that the field is an actual one. 

                    Dim IsFound As Boolean = False

                    ' Matching ignores case and double quotes and treats dots and underscores as
                    ' equal, so a field "estimate.name" matches a column named ESTIMATE_NAME.
                    For i = 0 To GlobalVariablesTable.Columns.Count - 1
                        Dim ColumnName As String = UCase(Trim(GlobalVariablesTable.Columns(i).ColumnName))
                        Dim VariableName As String = ColumnName.Replace("""", "")
                        Dim CurrentMergeFieldText As String = UCase(MergeFieldText)
                        CurrentMergeFieldText = CurrentMergeFieldText.Replace("""", "")
                        If VariableName.Replace(".", "_") = CurrentMergeFieldText.Replace(".", "_") Then
                            Dim value_ As String = GlobalVariablesTable.Rows(0)(ColumnName).ToString
                            IsFound = True
                        End If
                    Next

                    ' The first unknown field aborts the run before any merge, so a template is
                    ' either fully mergeable or not merged at all.
                    If Not IsFound Then
                        Return String.Format(My.Resources.Resources.MergedFieldMissing, MergeFieldText)
                    End If
                End If
            Next

            'Execute the merge command.
            'Clone current document because merging in a for loop seems to withdraw the previous merge fields and keep the last ones.
            'This is a work around
            Dim GemBoxTempDoc = Document.Clone(True)

            Try
                ' An unknown culture name makes the constructor throw, which is caught below and
                ' reported like a read failure.
                Dim GemBoxLanguage = New CultureInfo(LanguageOfDocument)
                GemBoxTempDoc.DefaultCharacterFormat.Language = GemBoxLanguage
                ' Only the first row of the table is merged; the table is built as a single row of
                ' values.
                GemBoxTempDoc.MailMerge.Execute(GlobalVariablesTable.Rows(0))

                'Deallocate memory associated to document and reassign it to the merged document
                Document = Nothing
                Document = GemBoxTempDoc

            Catch ex As Exception
                Return My.Resources.Resources.CannotReadDocument & GemBoxTempDocName & vbCrLf &
                    vbCrLf &
                    ex.Message
            End Try
        End If

        'Get informations about WBS format
        VarcolsMinutes = estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.DetailedSupplyAndWork, False, "")

        'Get setting defined in the first section of the Word document
        ErrMessage = GetDataFromFirstSection()

        ' A failure in reading the settings section clears the document and stops the run.
        If ErrMessage <> "" Then
            Document = Nothing
            Return ErrMessage
        End If

#End Region

        'Precalculates the entry number of the columns AppendixPath and AppendixTitle of the WBS 
        GetPositionOfWBSAppendixesColumns()

        'When it is asked to produce the prices of an Activity, the calculations are mandatory and may take some times.
        'Looking for somehow synchronisation

        If ds.MustHaveAccuratePrice = RequestedCalculation.SellingPrices Then
            ' Recalculation is attempted only when the estimate reports that prices may be stale;
            ' if the flag is still raised after ComputeAll, the document is refused rather than
            ' produced with wrong selling prices.
            If estimate.GetMightNeedRecalcSellingPrices Then
                frmEstimate.ComputeAll(False, False, True, Nothing)

                If estimate.GetMightNeedRecalcSellingPrices = True Then
                    Return (My.Resources.Resources.CannotCreateSellingPricesAreWrong)
                End If
            End If

        ElseIf ds.MustHaveAccuratePrice = RequestedCalculation.Costs Then
            ' Same rule for costs: recompute only when flagged, and refuse when the flag survives
            ' the recalculation.
            If estimate.GetMightNeedRecalcCosts Then
                frmEstimate.ComputeCosts_Executed(Nothing, Nothing)

                If estimate.GetMightNeedRecalcCosts = True Then
                    Return (My.Resources.Resources.CannotCreateCostsAreWrong)
                End If
            End If
        End If

        'Get minutes data. Not mandatory. 
        'Must be called here and not before, because of the optional cleaning of the uuseless style, otherwise the borders tyle stay defined and inserted        
        If ds.IncludeMinutes Then
            ' Either branch leaves both MinutesSheet and MinutesValues set, so later steps never
            ' meet a missing minutes sheet.
            MinutesSheet = GetAndFormatMinutesSheet()
            MinutesValues = MinutesSheet
        Else
            MinutesSheet = GetBlankSheet()
            MinutesValues = MinutesSheet
        End If

        'See subrout
        InitializeGlobals()

        'Try to get any info required to manage bookmarks
        If ds.ProceedWithRemovalOfBookmarks = ProceedWithBookmarks.First Then
            ' With First, bookmark removal runs before insertion at the start; with Last, the
            ' mirrored order (insertion, then removal) runs after the appendixes are added.
            ErrMessage = ManageShowHideBookmarks()

            If ErrMessage <> "" Then
                Document = Nothing
                Return ErrMessage
            End If
        End If

        If ds.ProceedWithInsertionOfBookmarks = ProceedWithBookmarks.First Then
            ErrMessage = ManageInsertBookmarks()

            If ErrMessage <> "" Then
                Document = Nothing
                Return ErrMessage
            End If
        End If

        'Go through all the elements of the Word source document and modify them so as to create the target document

        ErrMessage = ManageSourceWorkbookAreas()

        ' Area processing failures clear the document before returning, like the bookmark steps.
        If ErrMessage <> "" Then
            Document = Nothing
            Return ErrMessage
        End If

        'Define the level of headings in the WBS to be expanded according to chapters and how to expand them
        If ds.InsertWBSChapters > 0 Then
            ' Chapters are inserted only when a positive level is set in the settings.
            ErrMessage = InsertChapters()

            If ErrMessage <> "" Then
                Return ErrMessage
            End If
        End If

        ' WBS placement needs a pattern list, at least one pattern in it and SomeWBSs; the Count
        ' test is nested because And evaluates both operands, so the null check alone would not
        ' guard it.
        If Not IsNothing(ds.PatternWBS) And SomeWBSs Then
            If ds.PatternWBS.Count > 0 Then
                ErrMessage = PlaceWBSs()

                If ErrMessage <> "" Then
                    Return ErrMessage
                End If
            End If
        End If

        ' AddAppendixes is a 1-based section number that counts the settings section; a value past
        ' the end falls back to the last section. With 5 sections, 2 picks index 1 and 7 picks
        ' index 4.
        If ds.AddAppendixes > 0 Then
            Dim MySection As Section

            If ds.AddAppendixes >= Document.Sections.Count Then
                MySection = Document.Sections(Document.Sections.Count - 1)
            Else
                MySection = Document.Sections(ds.AddAppendixes - 1)
            End If

            'Sorting the appendixes. We do it before activating the settings
            If ds.WayToSortAppendixes <> SortAppenixes.None Then
                ' Sorting reorders whole rows (all six columns) in place, before the appendix
                ' pages are generated from them.
                Dim CurrentSortKey As String = ""

                'Parse the appendixes titles
                Dim FirstSortKey As Integer = -1
                Dim LastSortKey As Integer = -1
                ' A "DUMMY" key is written just after the last used row so that the final group
                ' also meets a key change and gets processed in the loop below; it is cleared
                ' again after sorting.
                For i = 10000 To 0 Step -1
                    If Appendixes(i, 1) <> "" Then
                        Appendixes(i + 1, 1) = "DUMMY"
                        Appendixes(i + 1, 5) = "DUMMY"
                        LastSortKey = i + 1
                        Exit For
                    End If
                Next i

                ' A group runs from the row where a new non-empty key appears up to the row before
                ' the next different key; rows with an empty key inside it are left where they
                ' are.
                For i = 0 To 10000
                    If Appendixes(i, 1) <> "" Then
                        If Appendixes(i, 5) <> "" Then
                            If Appendixes(i, 5) <> CurrentSortKey Then

                                If FirstSortKey > -1 Then
                                    Dim LastPosition As Integer = i - 1
                                    ' The keyed rows of the group are reversed by swapping from
                                    ' both ends. Rows 0, 1, 2 with key "A" then row 3 with "B": at
                                    ' i = 3, rows 0 and 2 swap, LastPosition drops to 1, the inner
                                    ' search meets k <= j and the group ends as 2, 1, 0.
                                    For j = FirstSortKey To LastPosition - 1
                                        If Appendixes(j, 5) <> "" Then
                                            Dim Temp(5) As String
                                            Temp(0) = Appendixes(j, 0)
                                            Temp(1) = Appendixes(j, 1)
                                            Temp(2) = Appendixes(j, 2)
                                            Temp(3) = Appendixes(j, 3)
                                            Temp(4) = Appendixes(j, 4)
                                            Temp(5) = Appendixes(j, 5)

                                            ' The search walks down from the current end of the
                                            ' group to the first keyed row above j; reaching j
                                            ' means the two ends have met.
                                            For k = LastPosition To FirstSortKey + 1 Step -1
                                                If k <= j Then
                                                    LastPosition = k - 1
                                                    Exit For
                                                End If

                                                If Appendixes(k, 5) <> "" Then
                                                    Appendixes(j, 0) = Appendixes(k, 0)
                                                    Appendixes(j, 1) = Appendixes(k, 1)
                                                    Appendixes(j, 2) = Appendixes(k, 2)
                                                    Appendixes(j, 3) = Appendixes(k, 3)
                                                    Appendixes(j, 4) = Appendixes(k, 4)
                                                    Appendixes(j, 5) = Appendixes(k, 5)

                                                    Appendixes(k, 0) = Temp(0)
                                                    Appendixes(k, 1) = Temp(1)
                                                    Appendixes(k, 2) = Temp(2)
                                                    Appendixes(k, 3) = Temp(3)
                                                    Appendixes(k, 4) = Temp(4)
                                                    Appendixes(k, 5) = Temp(5)

                                                    LastPosition = k - 1
                                                    Exit For
                                                End If

                                            Next k
                                            ' Once the lower end reaches j, every keyed row of the
                                            ' group has been swapped, so the rest of the group is
                                            ' skipped.
                                            If LastPosition <= j Then
                                                Exit For
                                            End If
                                        End If
                                    Next j
                                End If

                                CurrentSortKey = Appendixes(i, 5)
                                FirstSortKey = i
                            End If
                        End If
                    End If
                Next i

                ' Removes the sentinel so it never produces an appendix page.
                If LastSortKey > -1 Then
                    Appendixes(LastSortKey, 1) = ""
                    Appendixes(LastSortKey, 5) = ""
                End If
            End If

            Dim StyleHeading As ListStyle = Nothing
            Dim OriginalLevelOfHeading As Integer = 0

            ' OriginalLevelOfHeading is filled by reference and is used below to shift the list
            ' level of the appendix titles.
            StyleHeading = GetNumberingRule(MySection, MySection.Blocks.Count, ds.AppendixHeadingsLevel,
                                            OriginalLevelOfHeading)

            Dim LowKeyWBS As Integer = 0
            Dim HighKeyWBS As Integer = 10000
            Dim FilterKeyWBS As Integer = 1
            ' Only Ascending walks the array from 10000 down to 0; every other sort mode,
            ' including None, walks it upwards.
            If ds.WayToSortAppendixes = SortAppenixes.Ascending Then
                LowKeyWBS = 10000
                HighKeyWBS = 0
                FilterKeyWBS = -1
            End If

            For i = LowKeyWBS To HighKeyWBS Step FilterKeyWBS
                If Appendixes(i, 1) <> "" Then
                    ' In duplicate mode each bookmark in column 3 gets its own title page, link
                    ' paragraph and pushed copy of the appendix; otherwise one title and one
                    ' paragraph carry all links.
                    If ds.MustDuplicateAppendixes Then
                        Dim j As Integer = 0

                        If Appendixes(i, 3) <> "" Then

                            Dim Split3() As String = Split(Appendixes(i, 3), "|")
                            Dim Split4() As String = Split(Appendixes(i, 4), "|")

                            ' Columns 3 and 4 are pipe-separated lists read from the last entry to
                            ' the first; column 4 must hold at least as many entries as column 3,
                            ' since it is indexed with the same k.
                            For k = Split3.Length - 1 To 0 Step -1

                                Dim BodyParagraph = New Paragraph(Document)

                                If Split3(k) <> "" Then
                                    Dim TitleParagraph = New Paragraph(Document)
                                    ' The page break inside the title paragraph starts every
                                    ' appendix on a new page.
                                    TitleParagraph.Inlines.Add(New SpecialCharacter(Document, SpecialCharacterType.PageBreak))
                                    ClGemBoxInAPI.PutTextInParagraph(TitleParagraph, Appendixes(i, 0), Document,
                                                                     Nothing, Appendixes(i, 2))

                                    ' Levels 1 to 9 map to Heading1 to Heading9; any other level,
                                    ' including 0, falls back to the Title style.
                                    Select Case ds.AppendixHeadingsLevel
                                        Case 1 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading1)
                                        Case 2 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading2)
                                        Case 3 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading3)
                                        Case 4 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading4)
                                        Case 5 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading5)
                                        Case 6 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading6)
                                        Case 7 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading7)
                                        Case 8 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading8)
                                        Case 9 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading9)
                                        Case Else : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Title)
                                    End Select

                                    If Not IsNothing(StyleHeading) Then
                                        Dim IsBullet As Boolean = False
                                        ' The list level index is 0-based; an index outside the
                                        ' list style's levels leaves IsBullet false, so numbering
                                        ' is still applied.
                                        Dim k2 As Integer = ds.AppendixHeadingsLevel - 1
                                        If k2 >= 0 AndAlso k2 <= StyleHeading.ListLevelFormats.Count - 1 Then
                                            If StyleHeading.ListLevelFormats(k2).NumberStyle = NumberStyle.Bullet Then
                                                IsBullet = True
                                            End If
                                        End If

                                        If Not IsBullet Then
                                            TitleParagraph.ListFormat.Style = StyleHeading

                                            ' The list level is raised only when the appendix
                                            ' level is deeper than the original one: level 3
                                            ' against an original level 1 adds 2; a shallower
                                            ' level leaves it unchanged.
                                            Dim Diff As Integer = ds.AppendixHeadingsLevel - OriginalLevelOfHeading
                                            If Diff > 0 Then
                                                TitleParagraph.ListFormat.ListLevelNumber += ds.AppendixHeadingsLevel -
                                                                                             OriginalLevelOfHeading
                                            End If
                                        End If
                                    End If

                                    MySection.Blocks.Add(TitleParagraph)

                                    Dim WordText As Run = Nothing
                                    WordText = New Run(Document)
                                    ' Each "#" in the configured text is replaced by the matching
                                    ' column 4 entry.
                                    WordText.Text = ds.AppendixTextInAppendixPage.Replace("#", Split4(k))

                                    ' The link targets a bookmark named by the column 3 entry
                                    ' inside the document itself rather than an external address.
                                    Dim BookmarkLink = New Hyperlink(Document, Split3(k), "") With {
                                            .IsBookmarkLink = True
                                        }

                                    ' The template must define a "Hyperlink" style; the link text
                                    ' takes its look from it.
                                    WordText.CharacterFormat.Style = Document.Styles("Hyperlink")
                                    BookmarkLink.DisplayInlines.Add(WordText)
                                    BodyParagraph.Inlines.Add(BookmarkLink)

                                    ' A line break is added only when the next entry to be written
                                    ' (k - 1) is not empty, so no trailing break follows the last
                                    ' link.
                                    If k > 0 Then
                                        If Split3(k - 1) <> "" Then
                                            BodyParagraph.Inlines.Add(New SpecialCharacter(Document, SpecialCharacterType.LineBreak))
                                        End If
                                    End If

                                    BodyParagraph.ParagraphFormat.Alignment = HorizontalAlignment.Left
                                    MySection.Blocks.Add(BodyParagraph)

                                    ' j counts the copies already pushed for this row and is
                                    ' passed so each pushed copy can be told apart.
                                    PushAppendixDocument(MySection, i, True, j)
                                    j += 1
                                End If
                            Next k
                        End If
                    Else
                        Dim TitleParagraph As New Paragraph(Document)

                        TitleParagraph.Inlines.Add(New SpecialCharacter(Document, SpecialCharacterType.PageBreak))
                        ClGemBoxInAPI.PutTextInParagraph(TitleParagraph, Appendixes(i, 0), Document, Nothing,
                                                         Appendixes(i, 2))

                        Select Case ds.AppendixHeadingsLevel
                            Case 1 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading1)
                            Case 2 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading2)
                            Case 3 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading3)
                            Case 4 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading4)
                            Case 5 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading5)
                            Case 6 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading6)
                            Case 7 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading7)
                            Case 8 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading8)
                            Case 9 : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Heading9)
                            Case Else : TitleParagraph.ParagraphFormat.Style = AssignHeadings(StyleTemplateType.Title)
                        End Select

                        If Not IsNothing(StyleHeading) Then
                            Dim IsBullet As Boolean = False
                            Dim j As Integer = ds.AppendixHeadingsLevel - 1
                            If j >= 0 AndAlso j <= StyleHeading.ListLevelFormats.Count - 1 Then
                                If StyleHeading.ListLevelFormats(j).NumberStyle = NumberStyle.Bullet Then
                                    IsBullet = True
                                End If
                            End If

                            If Not IsBullet Then
                                TitleParagraph.ListFormat.Style = StyleHeading

                                Dim Diff As Integer = ds.AppendixHeadingsLevel - OriginalLevelOfHeading
                                If Diff > 0 Then
                                    TitleParagraph.ListFormat.ListLevelNumber += ds.AppendixHeadingsLevel -
                                                                                 OriginalLevelOfHeading
                                End If
                            End If
                        End If

                        MySection.Blocks.Add(TitleParagraph)


                        If Appendixes(i, 3) <> "" Then

                            Dim Split3() As String = Split(Appendixes(i, 3), "|")
                            Dim Split4() As String = Split(Appendixes(i, 4), "|")

                            Dim BodyParagraph = New Paragraph(Document)
                            ' Entries are read from last to first, so links appear in reverse
                            ' order of column 3 and empty entries produce no link.
                            For k = Split3.Length - 1 To 0 Step -1
                                If Split3(k) <> "" Then

                                    Dim WordText As Run = Nothing
                                    WordText = New Run(Document)
                                    WordText.Text = ds.AppendixTextInAppendixPage.Replace("#", Split4(k))

                                    Dim BookmarkLink = New Hyperlink(Document, Split3(k), "") With {
                                            .IsBookmarkLink = True
                                        }

                                    WordText.CharacterFormat.Style = Document.Styles("Hyperlink")
                                    BookmarkLink.DisplayInlines.Add(WordText)
                                    BodyParagraph.Inlines.Add(BookmarkLink)

                                    If k > 0 Then
                                        If Split3(k - 1) <> "" Then
                                            BodyParagraph.Inlines.Add(New SpecialCharacter(Document, SpecialCharacterType.LineBreak))
                                        End If
                                    End If

                                    BodyParagraph.ParagraphFormat.Alignment = HorizontalAlignment.Left
                                End If
                            Next k

                            ' When the appendix page text is blank the link paragraph is dropped,
                            ' leaving only the title before the appended content.
                            If Trim(ds.AppendixTextInAppendixPage) <> "" Then
                                MySection.Blocks.Add(BodyParagraph)
                            End If
                        End If

                        ' Non-duplicate mode pushes the appendix once, with -1 instead of a copy
                        ' counter.
                        PushAppendixDocument(MySection, i, False, -1)
                    End If
                End If
            Next i
        End If

        If (ds.ProceedWithInsertionOfBookmarks = ProceedWithBookmarks.Last) Then
            ErrMessage = ManageInsertBookmarks()

            If ErrMessage <> "" Then
                Document = Nothing
                Return ErrMessage
            End If
        End If

        If ds.ProceedWithRemovalOfBookmarks = ProceedWithBookmarks.Last Then
            ErrMessage = ManageShowHideBookmarks()

            If ErrMessage <> "" Then
                Document = Nothing
                Return ErrMessage
            End If
        End If

        ' The settings section is removed only now, because every section index used above,
        ' including AddAppendixes, counts it.
        Document.Sections.RemoveAt(0)

        ' The table of contents is rebuilt only when one exists, after all headings and appendixes
        ' are in place.
        If ds.AdaptTableOfContents Then

            Dim TocTest As Element
            TocTest = Document.GetChildElements(True, ElementType.TableOfEntries).Cast(Of TableOfEntries)().FirstOrDefault

            If Not IsNothing(TocTest) Then
                FillTocStyles(Document.Styles)
                Dim MyTocBuilder = New TocBuilder(Document)

                MyTocBuilder.Build()
            End If

        End If

        ' A forced format writes exactly one file; GemBox picks the save format from the extension
        ' of the path.
        Select Case ForcedOutputFormat
            Case OutputFormat.WordDocx
                Document.Save(TargetFileNoSuffix & ".docx")
                Exit Select

            Case GemBoxProcess.OutputFormat.WordDocm
                Document.Save(TargetFileNoSuffix & ".docm")
                Exit Select

            Case OutputFormat.Pdf
                Document.Save(TargetFileNoSuffix & ".pdf")
                Exit Select

            Case OutputFormat.Xps
                Document.Save(TargetFileNoSuffix & ".xps")

            Case OutputFormat.None
                ' Without a forced format, the settings choose the outputs, and
                ' RenderThroughWordAnyway forces the Word file even when Word output is off.
                If Myapi.MainSettings.CreateWord Or RenderThroughWordAnyway Then
                    Document.Save(TargetFileNoSuffix & NaturalFileExtension)
                End If

                If Myapi.MainSettings.CreatePDF Then
                    Document.Save(TargetFileNoSuffix & ".pdf")
                End If

                If Myapi.MainSettings.CreateXPS Then
                    Document.Save(TargetFileNoSuffix & ".xps")
                End If
        End Select

        ' Availability is reported when any one of the four outputs exists, even if another
        ' requested format was not written.
        If File.Exists(TargetFileNoSuffix & ".docx") Or File.Exists(TargetFileNoSuffix & ".docm") Or
           File.Exists(TargetFileNoSuffix & ".xps") Or
           File.Exists(TargetFileNoSuffix & ".pdf") Then
            TargetFileIsAvailaible = True
        End If

        ' A recorded error prevents the macro from being handed back; the message tells the user
        ' which macro will not run.
        If GlobalErrorWasMet Then
            If ds.ExecuteMacro.Trim = "" Then
                Return My.Resources.Resources.SomeErrorsWereEncountred
            Else
                Return My.Resources.Resources.SomeErrorsWereEncountred & vbCrLf & vbCrLf &
                       String.Format(My.Resources.Resources.MacroWontBeTriggered, ds.ExecuteMacro.Trim)
            End If
        Else
            ' The ByRef macro text is overwritten only on success, with the trimmed value from the
            ' document settings.
            ExcecuteMacro = ds.ExecuteMacro.Trim
            Return ""
        End If
    End Function
End Class
End Namespace
