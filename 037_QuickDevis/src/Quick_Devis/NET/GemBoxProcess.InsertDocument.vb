' Copies the content of a source GemBox document, or a single picture, into the class's target
' document, either into one cell of a table row or at a block position inside a section.
' Non-picture sources first have their merge fields filled from a one-row copy of the global
' variables table, extended with ROW_ columns read from a spreadsheet prepared for the task, and
' any REFERENCES_TO_MAIN bookmark is rebuilt as a list of bookmark hyperlinks. LANGUAGE_ bookmarks
' then decide whether the whole source is copied or only the span of the one bookmark matching the
' chosen language. ShiftFromPosition is passed by reference and grows with each block inserted
' into a section, so repeated calls at the same base position keep their blocks in order.
#Region " Imports "

Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ControlChars
Imports QDVCALCAPI = AlroNia

Imports System.Drawing.Printing
Imports GemBox.Document
Imports GemBox.Document.Tables

Imports Ixdaza.CommonApi
Imports Ixdaza.UserApi
Imports LorsaTro.Data
Imports MelneRia
Imports LorsaTro.ManagementBridge
Imports AlroNia

Imports SpreadsheetGear

#End Region

Namespace Quick_Devis.NET
Partial Class GemBoxProcess

#Region " Variables "

#End Region

#Region " Procedures Globales "

    ''' <summary>
    ''' When InsertToSection is False the target is cell ColumnToInsertTo of TableRowToInsertTo;
    ''' when True it is SectionToInsertTo at PositionOfBlockInSection + ShiftFromPosition. A
    ''' non-Nothing ChildPicture switches to picture mode, which skips merging, references and
    ''' language selection. ReferencedIndex -1 keeps every reference link, and IDOfWBSIfAny -1 means
    ''' no WBS pattern applies.
    ''' </summary>
    Private Sub InsertDocument(ByRef DocumentToInsertFrom As GemBox.Document.DocumentModel,
                              ByRef ChildPicture As GemBox.Document.Picture,
                              ByVal InsertToSection As Boolean,
                              Optional ByRef TableRowToInsertTo As TableRow = Nothing,
                              Optional ByRef SectionToInsertTo As Section = Nothing,
                              Optional ByVal PositionOfBlockInSection As Integer = 0,
                              Optional ByRef ShiftFromPosition As Integer = 0,
                              Optional ByVal IdentifierToTask As String = "",
                              Optional ByVal RowInFields As Integer = 0,
                              Optional ByVal ListOfBookmarks As String = "",
                              Optional ByVal ListOfTexts As String = "",
                              Optional ByVal ColumnToInsertTo As Integer = 0,
                              Optional ByVal ReferencedIndex As Integer = -1,
                              Optional ByVal IDOfWBSIfAny As Integer = -1)

        ' Picture mode is decided once here and used by every later section of the method.
        Dim IsPicture As Boolean = False
        If Not IsNothing(ChildPicture) Then IsPicture = True

#Region " Merge Fields "

        ' Clone copies only the table's columns, so the local table starts empty and gets exactly
        ' one row built in RowToAdd; the global table must hold at least one row, since Rows(0) is
        ' read.
        If Not IsNothing(GlobalVariablesTable) AndAlso Not IsPicture Then
            Dim LocalTableOfGlobalVariables As System.Data.DataTable = GlobalVariablesTable.Clone
            Dim RowToAdd(LocalTableOfGlobalVariables.Columns.Count - 1) As Object
            For CountColumn As Integer = 0 To LocalTableOfGlobalVariables.Columns.Count - 1
                RowToAdd(CountColumn) = GlobalVariablesTable.Rows(0)(GlobalVariablesTable.Columns(CountColumn))
            Next CountColumn
            ' ToExecuteMergeField first means "the source has merge fields"; it is reset and
            ' reused below to mean "at least one field matches a column".
            Dim ToExecuteMergeField As Boolean = False
            Dim FatalErrorText As String = ""
            Dim ContainsRowFields As Boolean = False
            ' First pass: finds out whether any merge field exists and stops at the first whose
            ' name starts with ROW_, because one is enough to require the per-row spreadsheet.
            For Each ChildField As GemBox.Document.Field In DocumentToInsertFrom.GetChildElements _
                (True, GemBox.Document.ElementType.Field)
                Dim FType As GemBox.Document.FieldType = ChildField.FieldType
                If FType = FieldType.MergeField Then
                    ' Everything from the first backslash on is cut off before trimming, so an
                    ' instruction "Price \# 0.00" yields "Price".
                    Dim FieldName As String = ChildField.GetInstructionText
                    If InStr(FieldName, "\") > 0 Then
                        FieldName = Left(FieldName, InStr(FieldName, "\") - 1)
                    End If
                    FieldName = Trim(FieldName)
                    ToExecuteMergeField = True
                    ' Four spaces are appended so that a name shorter than four characters, such
                    ' as "ROW", cannot match "ROW_".
                    If Left(UCase(FieldName) & "    ", 4) = "ROW_" Then
                        ContainsRowFields = True
                        Exit For
                    End If
                End If
            Next ChildField
            If ToExecuteMergeField Then
                ToExecuteMergeField = False
                If ContainsRowFields Then
                    Dim IncludeMinutes As Boolean = False
                    ' Minutes are asked for only when the IncludeMinutes setting is Groups.
                    If ds.IncludeMinutes = IncludeMinutesValues.Groups Then
                        IncludeMinutes = True
                    End If
                    Dim SourceWorkbook As IWorkbook = Nothing
                    ' SourceWorkbook is filled through its ByRef argument; its first worksheet is
                    ' read with names in row 0 and values in row 1, one variable per column.
                    Utility.PrepareMergingSourceFile(Me.estimate.MyAPI, Me.estimate, Nothing, True, IdentifierToTask, RowInFields, IncludeMinutes, True, SourceWorkbook)
                    If Not IsNothing(SourceWorkbook) Then
                        Dim CountColumnn As Integer = 0
                        ' Columns are read left to right until the first empty name cell, with
                        ' 16384 as an upper bound on the column index.
                        Do
                            Dim newVariableName As String = Trim(SourceWorkbook.Worksheets(0).Range(0, CountColumnn).Text)
                            If newVariableName = "" Then Exit Do
                            Dim newVariableValue As String = Trim(SourceWorkbook.Worksheets(0).Range(1, CountColumnn).Text)
                            ' Only ROW_ variables are added; the array grows by one and the column
                            ' is added in the same step so that array index and column index stay
                            ' aligned. A ROW_ name already present as a column makes Columns.Add
                            ' throw.
                            If Left(UCase(newVariableName) & "    ", 4) = "ROW_" Then
                                ReDim Preserve RowToAdd(UBound(RowToAdd) + 1)
                                LocalTableOfGlobalVariables.Columns.Add(Trim(newVariableName), GetType(String))
                                RowToAdd(UBound(RowToAdd)) = newVariableValue
                            End If
                            CountColumnn += 1
                        Loop While CountColumnn <= 16384
                    End If
                End If
                ' The table now holds its single row, the one passed to the mail merge below.
                LocalTableOfGlobalVariables.Rows.Add(RowToAdd)
                ' Second pass: each merge field is matched against every column name, ignoring
                ' case and double quotes on both sides, so a field named "client" matches a column
                ' CLIENT.
                For Each ChildField As GemBox.Document.Field In DocumentToInsertFrom.GetChildElements _
                    (True, GemBox.Document.ElementType.Field)
                    Dim FType As GemBox.Document.FieldType = ChildField.FieldType
                    If FType = FieldType.MergeField Then
                        Dim FieldName As String = ChildField.GetInstructionText
                        If InStr(FieldName, "\") > 0 Then
                            FieldName = Left(FieldName, InStr(FieldName, "\") - 1)
                        End If
                        FieldName = Trim(FieldName)
                        Dim ExistsInGlobalVariables As Boolean = False
                        For CountCol As Integer = 0 To LocalTableOfGlobalVariables.Columns.Count - 1
                            Dim TempVarName As String = UCase(Trim(LocalTableOfGlobalVariables.Columns(CountCol).ColumnName)).Replace(Chr(34), "")
                            Dim TempVarName2 As String = UCase(FieldName)
                            TempVarName2 = TempVarName2.Replace(Chr(34), "")
                            If TempVarName = TempVarName2 Then
                                ExistsInGlobalVariables = True
                                ToExecuteMergeField = True
                            End If
                        Next CountCol
                        ' A field with no matching column sets FatalErrorText, replacing any
                        ' earlier text, so only the last missing field name is kept.
                        If ExistsInGlobalVariables = False Then
                            FatalErrorText = String.Format(My.Resources.Resources.MergedFieldMissing, FieldName)
                        End If
                    End If
                Next ChildField
                ' The merge runs only if at least one field matched; a failure, including an
                ' unknown culture name in LanguageOfDocument, is caught and appended to
                ' FatalErrorText.
                If ToExecuteMergeField Then
                    If Not IsNothing(LocalTableOfGlobalVariables) Then
                        Try
                            ' The document's default language is set to the culture named by
                            ' LanguageOfDocument before the merge executes.
                            Dim myCulture As New Globalization.CultureInfo(LanguageOfDocument)
                            DocumentToInsertFrom.DefaultCharacterFormat.Language = myCulture
                            DocumentToInsertFrom.MailMerge.Execute(LocalTableOfGlobalVariables.Rows(0))
                        Catch ex As Exception
                            FatalErrorText &= My.Resources.Resources.CannotMerge & " " & ex.Message
                        End Try
                    End If
                End If
            End If
        End If
#End Region

#Region " Language Of Block "

        ' ToExecuteThisOne is raised by a LANGUAGE_EN bookmark, ToExecuteThisOneIsWin by
        ' LANGUAGE_EN-US and ToExecuteThisOneIsUS by a bookmark naming ds.language; if all stay
        ' False the whole source is copied.
        Dim ToExecuteThisOne As Boolean = False
        Dim ToExecuteThisOneIsWin As Boolean = False
        Dim ToExecuteThisOneIsUS As Boolean = False
        If Not IsPicture Then
            ' References are rebuilt only when both pipe-separated lists are non-empty.
            If ListOfBookmarks <> "" And ListOfTexts <> "" Then

                For Each TempBkm As GemBox.Document.Bookmark In DocumentToInsertFrom.Bookmarks
                    ' Any bookmark whose name starts with REFERENCES_TO_MAIN qualifies; padding
                    ' with spaces keeps Left from comparing a shorter name.
                    If (Left(UCase(Trim(TempBkm.Name)) & Space(20), Len("REFERENCES_TO_MAIN")) = "REFERENCES_TO_MAIN") _
                       AndAlso (ListOfBookmarks <> "") Then
                        ' The two lists are parallel: entry i of array1 is the bookmark a link
                        ' points to and entry i of array2 its display text.
                        Dim array1() As String = Split(ListOfBookmarks, "|")
                        Dim array2() As String = Split(ListOfTexts, "|")
                        ' The paragraph holding the bookmark end receives the links; its existing
                        ' runs are emptied while other inlines stay.
                        Dim TempPRH As GemBox.Document.Paragraph = CType(TempBkm.End.Parent, GemBox.Document.Paragraph)
                        For Each TempChildInline As GemBox.Document.Inline In TempPRH.Inlines
                            Dim TempElementType As ElementType = TempChildInline.ElementType
                            If TempElementType = ElementType.Run Then
                                Dim TempRun As GemBox.Document.Run = CType(TempChildInline, GemBox.Document.Run)
                                Dim TempFormat As GemBox.Document.CharacterFormat = TempRun.CharacterFormat
                                TempRun.Text = ""
                            End If
                        Next TempChildInline
                        Dim CountRef As Integer = 0
                        ' Entries are walked from last to first, so links appear in reverse list
                        ' order and CountRef counts non-empty entries from the end. With "A|B|C"
                        ' and ReferencedIndex -1 the paragraph gets C, B, A; with ReferencedIndex
                        ' 0 it gets only C and the loop stops.
                        For Loop1 As Integer = array1.Length - 1 To 0 Step -1
                            If array1(Loop1) <> "" Then
                                If ReferencedIndex = -1 OrElse CountRef = ReferencedIndex Then
                                    Dim NewParRef As New GemBox.Document.Paragraph(DocumentToInsertFrom)
                                    Dim InParRef As GemBox.Document.Run = Nothing
                                    InParRef = New Run(DocumentToInsertFrom)
                                    InParRef.Text = array2(Loop1)
                                    Dim newLink As GemBox.Document.Hyperlink = New Hyperlink(DocumentToInsertFrom, array1(Loop1), "")
                                    newLink.IsBookmarkLink = True
                                    InParRef.CharacterFormat.Style = CType(DocumentToInsertFrom.Styles("Hyperlink"), CharacterStyle)
                                    newLink.DisplayInlines.Add(InParRef)
                                    TempPRH.Inlines.Add(newLink)
                                    ' A line break separates links only when all links are shown
                                    ' and the next entry to be visited is not empty.
                                    If Loop1 > 0 AndAlso array1(Loop1 - 1) <> "" AndAlso ReferencedIndex = -1 Then
                                        TempPRH.Inlines.Add(New GemBox.Document.SpecialCharacter(DocumentToInsertFrom, SpecialCharacterType.LineBreak))
                                    End If
                                    TempPRH.ParagraphFormat.Alignment = GemBox.Document.HorizontalAlignment.Left
                                    If ReferencedIndex > -1 Then
                                        Exit For
                                    End If
                                End If
                                CountRef += 1
                            End If
                        Next Loop1
                    End If
                Next TempBkm
            End If
            ' Scans for LANGUAGE_ bookmarks; the suffix after the prefix is trimmed and
            ' upper-cased before comparison.
            For Each TempBkm As GemBox.Document.Bookmark In DocumentToInsertFrom.Bookmarks
                If Left(UCase(Trim(TempBkm.Name)), Len("LANGUAGE_")) = "LANGUAGE_" Then
                    Dim TempLanguage As String = UCase(Trim(Mid(TempBkm.Name, Len("LANGUAGE_") + 1)))
                    If TempLanguage = "EN" Then
                        ToExecuteThisOne = True
                    End If
                    If TempLanguage = "EN-US" Then
                        ToExecuteThisOneIsWin = True
                    End If
                    If TempLanguage = ds.language Then
                        ToExecuteThisOneIsUS = True
                    End If
                    ' Hyphens in ds.language are also tried as underscores, so a bookmark
                    ' LANGUAGE_FR_FR matches a language FR-FR.
                    If TempLanguage = ds.language.Replace("-", "_") Then
                        ToExecuteThisOneIsUS = True
                    End If
                End If
            Next TempBkm

            ' Precedence is the selected language, then EN-US, then EN, and at most one flag stays
            ' True. Bookmarks LANGUAGE_EN and LANGUAGE_FR_FR with language FR-FR leave only
            ' ToExecuteThisOneIsUS set.
            If ToExecuteThisOneIsUS Then
                ToExecuteThisOne = False
                ToExecuteThisOneIsWin = False
            ElseIf ToExecuteThisOneIsWin Then
                ToExecuteThisOne = False
            End If
        End If
#End Region

        ' No language flag set, or picture mode: the whole source, or the picture, is inserted.
        If (ToExecuteThisOneIsUS = False) And (ToExecuteThisOneIsWin = False) And (ToExecuteThisOne = False) Then
            Dim CountBlocksAdded As Integer = 0
            If Not IsPicture Then
                For Each SectionOrg As GemBox.Document.Section In DocumentToInsertFrom.Sections
                    ' ManageAppendixesTables is applied to each source section over its full block
                    ' range before anything is copied.
                    ManageAppendixesTables(SectionOrg, DocumentToInsertFrom, 0, SectionOrg.Blocks.Count - 1)
                Next SectionOrg
            End If

            If IsPicture Then
                ' CoeffWH is the height-to-width ratio, left at 1 for a zero width so scaling
                ' cannot divide by zero.
                Dim ImageWidth As Double = ChildPicture.Layout.Size.Width
                Dim imageHeight As Double = ChildPicture.Layout.Size.Height
                Dim CoeffWH As Double = 1
                If ImageWidth <> 0 Then
                    CoeffWH = imageHeight / ImageWidth
                End If
                Dim ImageMaxWidthInTable As Integer = 0
                ' In a table cell the width limit comes from the WBS pattern when an index is
                ' given, else from the minutes pattern when documents stay in tables, else from
                ' the general setting; section insertion always uses the general setting.
                If InsertToSection = False Then
                    If IDOfWBSIfAny > -1 Then
                        ImageMaxWidthInTable = ds.PatternWBS(IDOfWBSIfAny).MaxWidthOfRawImages
                    ElseIf ds.PatternMinutes.DocumentsStayInTables Then
                        ImageMaxWidthInTable = ds.PatternMinutes.MaxWidthOfRawImages
                    Else
                        ImageMaxWidthInTable = ds.MaxWidthOfRawImages
                    End If
                Else
                    ImageMaxWidthInTable = ds.MaxWidthOfRawImages
                End If
                ' A limit of zero or less disables resizing; otherwise a wider picture is scaled
                ' keeping its ratio, so 800 by 400 with a limit of 500 becomes 500 by 250.
                If ImageMaxWidthInTable > 0 Then
                    If ImageWidth > ImageMaxWidthInTable Then
                        Dim NewSize As New GemBox.Document.Size(ImageMaxWidthInTable, ImageMaxWidthInTable * CoeffWH)
                        ChildPicture.Layout.Size = NewSize
                    End If
                End If
                ' The paragraph is created in the target document; the picture sits between two
                ' 4-point space runs and is followed by a line break.
                Dim NewPar As New GemBox.Document.Paragraph(Me.document)
                Dim InPar1 As New GemBox.Document.Run(Me.document, " ")
                InPar1.CharacterFormat = New GemBox.Document.CharacterFormat
                InPar1.CharacterFormat.Size = 4
                NewPar.Inlines.Add(InPar1)
                NewPar.Inlines.Add(ChildPicture)
                Dim InPar2 As New GemBox.Document.Run(Me.document, " ")
                InPar2.CharacterFormat = New GemBox.Document.CharacterFormat
                InPar2.CharacterFormat.Size = 4
                NewPar.Inlines.Add(InPar2)
                NewPar.Inlines.Add(New GemBox.Document.SpecialCharacter(Me.document, SpecialCharacterType.LineBreak))
                If InsertToSection = False Then
                    TableRowToInsertTo.Cells(ColumnToInsertTo).Blocks.Add(NewPar)
                Else
                    ' Inserting at base position plus shift and then incrementing the shift places
                    ' each new block after the ones inserted before it.
                    SectionToInsertTo.Blocks.Insert(PositionOfBlockInSection + ShiftFromPosition, NewPar)
                    ShiftFromPosition += 1
                End If
                CountBlocksAdded += 1
            Else
                ' Each source section is deep-cloned and imported into the target; the third
                ' Import argument is True only when DoNotImportExistingStyles is set.
                For Each TempSection As GemBox.Document.Section In DocumentToInsertFrom.Sections
                    Dim TempSection1 As GemBox.Document.Section = Nothing
                    TempSection1 = TempSection.Clone(True)
                    Dim TempSection2 As GemBox.Document.Section = Nothing
                    If ds.DoNotImportExistingStyles = False Then
                        TempSection2 = Me.document.Import(TempSection1, True, False)
                    Else
                        TempSection2 = Me.document.Import(TempSection1, True, True)
                    End If
                    For CountBlocks As Integer = 0 To TempSection2.Blocks.Count - 1
                        If InsertToSection = False Then
                            ' Blocks are cloned again from the imported section, which keeps its
                            ' own copies.
                            TableRowToInsertTo.Cells(ColumnToInsertTo).Blocks.Add(TempSection2.Blocks(CountBlocks).Clone(True))
                        Else
                            SectionToInsertTo.Blocks.Insert(PositionOfBlockInSection + ShiftFromPosition, TempSection2.Blocks(CountBlocks).Clone(True))
                            ShiftFromPosition += 1
                        End If
                        CountBlocksAdded += 1
                    Next CountBlocks
                Next TempSection
            End If
        Else
            ' A language flag is set: only the content between the start and end of the matching
            ' LANGUAGE_ bookmark is copied.
            For Each TempBkm As GemBox.Document.Bookmark In DocumentToInsertFrom.Bookmarks
                If Left(UCase(Trim(TempBkm.Name)), Len("LANGUAGE_")) = "LANGUAGE_" Then

                    Dim TempLanguage As String = UCase(Trim(Mid(TempBkm.Name, Len("LANGUAGE_") + 1)))
                    ' The same precedence is re-applied per bookmark, so only bookmarks matching
                    ' the surviving flag are copied.
                    If (ToExecuteThisOneIsUS And ((TempLanguage = ds.language) Or (TempLanguage = ds.language.Replace("-", "_")))) _
                                Or (ToExecuteThisOneIsWin And (TempLanguage = "EN-US")) Or (ToExecuteThisOne And (TempLanguage = "EN")) Then
                        ' The bookmark start must sit in a paragraph; the first BookmarkStart with
                        ' the same name gives its inline index, or -1 if none is found.
                        Dim PRH As GemBox.Document.Paragraph = CType(TempBkm.Start.Parent, GemBox.Document.Paragraph)
                        Dim BkmStart As GemBox.Document.BookmarkStart = Nothing
                        Dim PositionOfBksStart As Integer = -1
                        For Each TempChildInline As GemBox.Document.Inline In PRH.Inlines
                            Dim TempElementType As ElementType = TempChildInline.ElementType
                            If TempElementType = ElementType.BookmarkStart AndAlso BkmStart Is Nothing Then
                                Dim TempRun As GemBox.Document.BookmarkStart = CType(TempChildInline, GemBox.Document.BookmarkStart)
                                If TempRun.Name = TempBkm.Name Then
                                    BkmStart = TempRun
                                    PositionOfBksStart = PRH.Inlines.IndexOf(TempRun)
                                End If
                            End If
                        Next TempChildInline
                        ' Same search for the bookmark end in the paragraph that holds it.
                        Dim PRHV As GemBox.Document.Paragraph = CType(TempBkm.End.Parent, GemBox.Document.Paragraph)
                        Dim BkmEnd As GemBox.Document.BookmarkEnd = Nothing
                        Dim PositionOfBksEnd As Integer = -1
                        For Each TempChildInline As GemBox.Document.Inline In PRHV.Inlines
                            Dim TempElementType As ElementType = TempChildInline.ElementType
                            If TempElementType = ElementType.BookmarkEnd AndAlso BkmEnd Is Nothing Then
                                Dim TempRun As GemBox.Document.BookmarkEnd = CType(TempChildInline, GemBox.Document.BookmarkEnd)
                                If TempRun.Name = TempBkm.Name Then
                                    BkmEnd = TempRun
                                    PositionOfBksEnd = PRHV.Inlines.IndexOf(TempRun)
                                End If
                            End If
                        Next TempChildInline
                        Dim PositionInSectionOfBkmStart As Integer = -1
                        Dim PositionInSectionOfBkmEnd As Integer = -1
                        ' GetParentSection returns the owning section and, through its ByRef
                        ' argument, the paragraph's block index; the span is copied only when both
                        ' ends lie in the same section and both indexes were found.
                        Dim SectionStart As GemBox.Document.Section = GetParentSection(PRH, PositionInSectionOfBkmStart)
                        Dim SectionEnd As GemBox.Document.Section = GetParentSection(PRHV, PositionInSectionOfBkmEnd)

                        If (IsNothing(SectionStart) = False) And (SectionStart Is SectionEnd) _
                                And (PositionInSectionOfBkmStart <> -1) And (PositionInSectionOfBkmEnd <> -1) Then

                            ' Appendix tables are handled only inside the bookmark's block range.
                            ManageAppendixesTables(SectionStart, DocumentToInsertFrom, PositionInSectionOfBkmStart, PositionInSectionOfBkmEnd)

                            Dim TempSection1 As GemBox.Document.Section = Nothing
                            ' The whole section is cloned and imported, then its blocks are read
                            ' by the same indexes as in SectionStart.
                            TempSection1 = SectionStart.Clone(True)

                            Dim TempSection2 As GemBox.Document.Section = Nothing
                            If ds.DoNotImportExistingStyles = False Then
                                TempSection2 = Me.document.Import(TempSection1, True, False)
                            Else
                                TempSection2 = Me.document.Import(TempSection1, True, True)
                            End If

                            Dim CursorPosition As Integer = 0
                            Dim PictureAdded As Boolean = False
                            For CountBlocks As Integer = 0 To SectionStart.Blocks.Count - 1
                                ' Only blocks from the start block to the end block, inclusive,
                                ' are copied.
                                If (CursorPosition >= PositionInSectionOfBkmStart) And (CursorPosition <= PositionInSectionOfBkmEnd) Then
                                    Dim BlockToRead As GemBox.Document.Block = TempSection2.Blocks(CountBlocks)
                                    If BlockToRead.ElementType = ElementType.Paragraph Then
                                        ' Both ends in one paragraph: inlines after the end are
                                        ' removed before those before the start, so the end index
                                        ' is still valid. For [a, start, b, end, c] with indexes 1
                                        ' and 3, c is removed, then a, leaving [start, b, end].
                                        If (CursorPosition = PositionInSectionOfBkmStart) And (PositionInSectionOfBkmStart = PositionInSectionOfBkmEnd) Then
                                            If (PositionOfBksStart > -1) And (PositionOfBksEnd > -1) Then
                                                If (PositionOfBksEnd > -1) And (PositionOfBksEnd < CType(BlockToRead, GemBox.Document.Paragraph).Inlines.Count - 1) Then
                                                    ' The loop bounds are fixed on entry, so exactly
                                                    ' Count - 1 - PositionOfBksEnd inlines are taken off
                                                    ' the end.
                                                    For Loop1 As Integer = PositionOfBksEnd + 1 To CType(BlockToRead, GemBox.Document.Paragraph).Inlines.Count - 1
                                                        CType(BlockToRead, GemBox.Document.Paragraph).Inlines.RemoveAt(CType(BlockToRead, GemBox.Document.Paragraph).Inlines.Count - 1)
                                                    Next Loop1
                                                End If
                                                If PositionOfBksStart > 0 Then
                                                    For Loop1 As Integer = PositionOfBksStart - 1 To 0 Step -1
                                                        CType(BlockToRead, GemBox.Document.Paragraph).Inlines.RemoveAt(0)
                                                    Next Loop1
                                                End If
                                            End If
                                        ElseIf (CursorPosition = PositionInSectionOfBkmStart) Then
                                            If PositionOfBksStart > 0 Then
                                                For Loop1 As Integer = PositionOfBksStart - 1 To 0 Step -1
                                                    CType(BlockToRead, GemBox.Document.Paragraph).Inlines.RemoveAt(0)
                                                Next Loop1
                                            End If
                                        ElseIf (CursorPosition = PositionInSectionOfBkmEnd) Then
                                            If (PositionOfBksEnd > -1) And (PositionOfBksEnd < CType(BlockToRead, GemBox.Document.Paragraph).Inlines.Count - 1) Then
                                                For Loop1 As Integer = PositionOfBksEnd + 1 To CType(BlockToRead, GemBox.Document.Paragraph).Inlines.Count - 1
                                                    CType(BlockToRead, GemBox.Document.Paragraph).Inlines.RemoveAt(CType(BlockToRead, GemBox.Document.Paragraph).Inlines.Count - 1)
                                                Next Loop1
                                            End If
                                        End If
                                    End If
                                    If (InsertToSection = False) Then
                                        ' For a WBS pattern with IncludeOnlyDocuments, a marker
                                        ' paragraph is added to the cell once, before the first
                                        ' copied block; PictureAdded records that a block has been
                                        ' added.
                                        If (PictureAdded = False) AndAlso (IDOfWBSIfAny > -1) Then
                                            If ds.PatternWBS(IDOfWBSIfAny).IncludeOnlyDocuments Then
                                                Dim NewPar As New GemBox.Document.Paragraph(Me.document)
                                                Dim InPar As New GemBox.Document.Run(Me.document)
                                                InPar.Text = "#{Marker_Means_Insert_Only_Documents}#"
                                                NewPar.Inlines.Add(InPar)
                                                TableRowToInsertTo.Cells(ColumnToInsertTo).Blocks.Add(NewPar)
                                            End If
                                        End If
                                        TableRowToInsertTo.Cells(ColumnToInsertTo).Blocks.Add(BlockToRead.Clone(True))
                                        PictureAdded = True
                                    Else
                                        ' Section insertion advances ShiftFromPosition for each
                                        ' block, keeping the copied span in its original order.
                                        SectionToInsertTo.Blocks.Insert(PositionOfBlockInSection + ShiftFromPosition, BlockToRead.Clone(True))
                                        ShiftFromPosition += 1
                                    End If
                                End If
                                CursorPosition += 1
                            Next CountBlocks
                        End If

                    End If

                End If
            Next TempBkm

        End If

    End Sub

#End Region

End Class
End Namespace
