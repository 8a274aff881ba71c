' These members of the GemBoxProcess class fill in the GemBox document held in the shared document
' field, using data from the shared ds, estimate, Appendixes and BookmarkTable fields. Appendix
' files listed in Appendixes are inserted into a section, separated by page breaks, and heading
' styles are fetched or created on demand. Typed global variables are read from
' estimate.GlobalVars. Two bookmark-driven passes use those variables as conditions:
' ManageSourceWorkbookAreas inserts spreadsheet areas at bookmarks, and ManageShowHideBookmarks
' deletes the content between a bookmark's start and end. Both passes resolve bookmark names
' through ClGemBoxInAPI.GetTrueBookmarkName and return "" on success or a message describing the
' first or last problem met.
Imports LorsaTro.Data

Imports MelneRia

Namespace Quick_Devis.NET
Partial Friend Class GemBoxProcess

    '============================================================================
    'Contains Appendixes that are to be added to the document

    Private Function RemoveSpecialCharacters(PassedText As String) As String

        ' Keeps only the text before the first line break. For example, "Lot A" & vbCrLf &
        ' "detail" gives "Lot A", and text that starts with a break gives an empty result.
        Dim OutString As String = PassedText
        ' InStr returns a 1-based position, or 0 when the break is absent, and the If treats any
        ' nonzero value as True. CR is tried alone after CRLF, and LF alone is tried last.
        If InStr(OutString, vbCrLf) Then
            OutString = Left(OutString, InStr(OutString, vbCrLf) - 1)
        ElseIf InStr(OutString, Chr(13)) Then
            OutString = Left(OutString, InStr(OutString, Chr(13)) - 1)
        ElseIf InStr(OutString, Chr(10)) Then
            OutString = Left(OutString, InStr(OutString, Chr(10)) - 1)
        End If
        Return OutString

    End Function

    ''' <summary>
    ''' Inserts every file named in row i of Appendixes at the end of AppendixSection, one after
    ''' another. Columns 3 and 4 of the same row are passed on to InsertDocumentInSection.
    ''' </summary>
    Private Sub PushAppendixDocument(AppendixSection As GemBox.Document.Section, ByVal i As Integer, ByVal DuplicateAppendixes As Boolean, ByVal ReferencedIndex As Integer)

        ' Column 1 holds one or more file paths separated by "|". Blank or whitespace-only entries
        ' are skipped.
        Dim Docs() As String = Split(Appendixes(i, 1), "|")

        For j As Integer = 0 To Docs.Length - 1

            If Trim(Docs(j)) <> "" Then
                ' LastRead restarts at 1 for each file, so no reading position carries over from
                ' one inserted document to the next.
                Dim LastRead As Integer = 1
                ' The target index is recomputed from the current block count on each pass, so
                ' each file lands after everything already added. The referenced index is passed
                ' only when DuplicateAppendixes is set; otherwise -1 is passed.
                Call InsertDocumentInSection(Trim(Docs(j)), AppendixSection, AppendixSection.Blocks.Count - 1, LastRead, Appendixes(i, 3), Appendixes(i, 4), CInt(IIf(DuplicateAppendixes, ReferencedIndex, -1)), "", 0)
                ' The page break depends on the entry's place in the split list, not on whether
                ' later entries are blank. For "a.docx|" a break still follows a.docx.
                If j < Docs.Length - 1 Then
                    Dim SpecialParagraph As New GemBox.Document.Paragraph(document)
                    SpecialParagraph.Inlines.Add(New GemBox.Document.SpecialCharacter(document, GemBox.Document.SpecialCharacterType.PageBreak))
                    AppendixSection.Blocks.Add(SpecialParagraph)
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns the document style for a heading or title template, creating it only the first time.
    ''' Only the nine heading levels and Title are given a style name.
    ''' </summary>
    Private Function AssignHeadings(ByVal Heading As GemBox.Document.StyleTemplateType) As GemBox.Document.Style

        Dim CurrentStyle As GemBox.Document.Style = Nothing
        Dim StyleName As String = ""
        Select Case Heading
            Case GemBox.Document.StyleTemplateType.Heading1
                StyleName = "heading 1"
            Case GemBox.Document.StyleTemplateType.Heading2
                StyleName = "heading 2"
            Case GemBox.Document.StyleTemplateType.Heading3
                StyleName = "heading 3"
            Case GemBox.Document.StyleTemplateType.Heading4
                StyleName = "heading 4"
            Case GemBox.Document.StyleTemplateType.Heading5
                StyleName = "heading 5"
            Case GemBox.Document.StyleTemplateType.Heading6
                StyleName = "heading 6"
            Case GemBox.Document.StyleTemplateType.Heading7
                StyleName = "heading 7"
            Case GemBox.Document.StyleTemplateType.Heading8
                StyleName = "heading 8"
            Case GemBox.Document.StyleTemplateType.Heading9
                StyleName = "heading 9"
            Case GemBox.Document.StyleTemplateType.Title
                StyleName = "title"

        End Select


        ' Looking the style up by its built-in lowercase name first means repeated calls return
        ' the same style object instead of adding duplicates to document.Styles.
        If document.Styles.Contains(StyleName) Then
            CurrentStyle = document.Styles(StyleName)
        Else
            CurrentStyle = GemBox.Document.Style.CreateStyle(Heading, document)
            document.Styles.Add(CurrentStyle)
        End If

        Return CurrentStyle

    End Function

    '===========================================================
    'Function that returns either the valued read from a global variable (row of GlobalVars Table of the estimate object
    'if the variable is defined there or nothing if no variable TableName.FieldName is not defined in the global variables array
    'We force this to avoid replacement of not defined variables when invoking TEVCC.
    Private Function GetValueFromGlobalVariable(ByVal VarName As String, ByRef Found As Boolean) As Object

        ' Found is cleared before the lookup, so callers can tell a missing variable from one
        ' whose value is Nothing or empty. Rows.Find searches the primary key of GlobalVars, which
        ' must have one.
        Found = False
        Dim GlobalVariablesRow As DataRow = estimate.GlobalVars.Rows.Find(VarName)
        Dim OutValue As Object = Nothing
        ' When no row matches, the function returns Nothing and Found stays False.
        If Not GlobalVariablesRow Is Nothing Then
            OutValue = GetValueFromGlobalVariableRow(GlobalVariablesRow)
            Found = True
        End If
        Return OutValue

    End Function

    ''' <summary>
    ''' Picks the value column that matches the row's Type. Strings come from StringValue, while
    ''' numbers and dates share DoubleValue.
    ''' </summary>
    Private Function GetValueFromGlobalVariableRow(ByVal drow As DataRow) As Object

        Select Case CType(drow("Type"), QDAPI.Estimate.EGlobalVarType)
            Case QDAPI.Estimate.EGlobalVarType.EString
                Return drow("StringValue")
            Case QDAPI.Estimate.EGlobalVarType.ENumber
                Return drow("DoubleValue")
            Case QDAPI.Estimate.EGlobalVarType.EDate
                ' Dates are stored as OLE Automation days. For example, 1.5 becomes 31 Dec 1899 at
                ' 12:00, and the fraction gives the time of day.
                Return DateTime.FromOADate(CDbl(drow("DoubleValue")))
            Case Else
                ' Any other type yields an empty string rather than Nothing.
                Return ""
        End Select

    End Function

    '================================================
    'Integrates spreadsheet areas
    Private Function ManageSourceWorkbookAreas() As String

        ' With no workbook list there is nothing to insert, which counts as success.
        If IsNothing(ds.SourceWorkbooksArray) Then
            Return ""
        End If

        'All workbooks are executed
        For k As Integer = 0 To ds.SourceWorkbooksArray.Length - 1

            Dim WkBookPath As String = Trim(ds.SourceWorkbooksArray(k).Workbook)
            Dim WkBookName As String = Trim(ds.SourceWorkbooksArray(k).Name)
            Dim BmkName As String = Trim(ds.SourceWorkbooksArray(k).BookmarkName)

            ' The bookmark name from the definition is resolved to the name actually used in the
            ' document before it is tested and used.
            BmkName = ClGemBoxInAPI.GetTrueBookmarkName(BmkName, BookmarkTable, document)

            ' An entry missing any of bookmark, path or name is skipped without an error.
            If BmkName <> "" And WkBookPath <> "" And WkBookName <> "" Then

                'Added 10 05 2006 => confirms only inserts spreadsheets for which variables value meets contitional value
                Dim TestVariableName As String = Trim(ds.SourceWorkbooksArray(k).VariableName).ToUpper
                Dim TestVariableValue As String = Trim(ds.SourceWorkbooksArray(k).VariableValue).ToUpper

                Dim ExecuteRowOperation As Boolean = False

                ' A condition needs both a variable name and a value. If either is blank, the
                ' areas are always inserted.
                If TestVariableName = "" Or TestVariableValue = "" Then
                    ExecuteRowOperation = True
                Else
                    'Only works with global variables TEVCC 2 parses
                    Dim VarFound As Boolean = False
                    ' The variable name is trimmed and upper-cased before the lookup. The returned
                    ' object is converted to String, so numbers and dates are compared through
                    ' that text form. An undefined variable means the areas are not inserted.
                    Dim ActualValue As String = GetValueFromGlobalVariable(TestVariableName, VarFound)
                    If VarFound Then
                        If TestVariableValue.ToUpper = ActualValue.ToUpper Then
                            ExecuteRowOperation = True
                        End If
                    End If
                End If

                'End added 10 05 2006
                If ExecuteRowOperation Then
                    'Inserts all defined components from workbooks
                    Dim ErrorMessage As String = ClGemBoxInAPI.ProceedWithInsertAreas(WkBookPath, BmkName, WkBookName, ds.SourceWorkbooksArray(k).FitToPage, ds.SourceWorkbooksArray(k).AdjustRowHeight, BookmarkTable, document, estimate, Nothing)

                    ' "CONTINUEFOR" from ProceedWithInsertAreas is treated like success and the
                    ' loop moves on to the next workbook.
                    If ErrorMessage <> "CONTINUEFOR" Then
                        If ErrorMessage <> "" Then
                            ' Any other non-empty message stops the pass at once, and later
                            ' workbooks are not processed.
                            Return ErrorMessage
                        End If
                    End If
                End If
            End If

        Next

        Return ""

    End Function

    ''' <summary>
    ''' For each show/hide entry whose global variable equals the given value, deletes everything
    ''' between the bookmark's start and end. That includes the markers, whole blocks in between,
    ''' and paragraphs left empty. The bookmark must lie within one section, or within a single
    ''' table cell.
    ''' </summary>
    Private Function ManageShowHideBookmarks() As String

        'Added 02 03 2009
        '============================================
        'Manages show / hide bookmarks
        '============================================
        'Handles ShowHideParagraphs
        'A paragraph can be hidden or shown if the value of variable TableDef.FieldName criterion matches
        'a paragraph which is only inside a table cell raises an error.
        'The ShowHideParagraphs.BookmarkName that contains space character substitutes (backslash character) is first translated in the
        'clause
        '=================================================================================================================
        If IsNothing(ds.BmkRemoveArray) Then
            Return ""
        End If

        If ds.BmkRemoveArray.Length > 0 Then
            ' The waiting bar is started only when there are entries. The later StopProcess calls
            ' are guarded by the same Length test.
            QDAPI.clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.Resources.ManageShowHideBmk, 100, True, False)
        End If

        ' ErrorMessage is shared by all entries. Once any entry records a message, the removal
        ' step is skipped for every later entry, and the last message recorded is returned.
        Dim ErrorMessage As String = ""

        For k As Integer = 0 To ds.BmkRemoveArray.Length - 1

            If Trim(ds.BmkRemoveArray(k).BookmarkName) <> "" Then

                Dim TestVariableName As String = Trim(ds.BmkRemoveArray(k).VariableName)
                Dim TestVariableValue As String = Trim(ds.BmkRemoveArray(k).VariableValue)

                ' Entries without both a variable name and a value are ignored entirely, unlike in
                ' the workbook pass.
                If TestVariableName <> "" And TestVariableValue <> "" Then

                    'Short values compare in upper case
                    Dim VarFound As Boolean = False
                    ' The lookup uses VariableName as stored, untrimmed, and the value comparison
                    ' below uses the untrimmed VariableValue in upper case.
                    Dim ActualValue As String = GetValueFromGlobalVariable(ds.BmkRemoveArray(k).VariableName, VarFound)

                    If VarFound Then

                        ' The bookmarked content is deleted when the variable equals the value.
                        ' Otherwise it is left in place.
                        If ds.BmkRemoveArray(k).VariableValue.ToUpper = ActualValue.ToUpper Then

                            Dim TrueBookmarkName As String = ClGemBoxInAPI.GetTrueBookmarkName(ds.BmkRemoveArray(k).BookmarkName, BookmarkTable, document)
                            ' The already resolved name is passed through GetTrueBookmarkName a
                            ' second time before use.
                            TrueBookmarkName = ClGemBoxInAPI.GetTrueBookmarkName(TrueBookmarkName, BookmarkTable, document)

                            'May wish to use the parent property of mother level to track the bookmark Name
                            Dim StartParagraph As GemBox.Document.Paragraph
                            Dim EndParagraph As GemBox.Document.Paragraph

                            ' A missing bookmark, or a start or end whose parent is not a
                            ' Paragraph, throws here. The pass then stops all waiting-bar
                            ' processes and returns at once.
                            Try
                                StartParagraph = DirectCast(document.Bookmarks(TrueBookmarkName).Start.Parent, GemBox.Document.Paragraph)
                                EndParagraph = DirectCast(document.Bookmarks(TrueBookmarkName).End.Parent, GemBox.Document.Paragraph)
                            Catch ex As Exception
                                'Means the bookmark name is invalid
                                'This happens when a table has been inserted in the template document in replacemement of the text 
                                'between start and end bookmark definitions
                                QDAPI.clGuiWrapper.MainWaitingBar.StopAllProcesses()
                                Return My.Resources.Resources.CantFindBmk & " " & TrueBookmarkName
                            End Try

                            'In the case of a paragraph we check that it is enclosed in the proper block (section, table cell, .... in section)

                            Dim ParagraphTableCell As GemBox.Document.Tables.TableCell = Nothing

                            ' A start paragraph with no parent ends the whole pass with an error.
                            If IsNothing(StartParagraph.Parent) Then

                                ErrorMessage = My.Resources.Resources.CannotAdaptShowHideBookmarks & vbCrLf & vbCrLf & "The bookmark: " & TrueBookmarkName & " is set across several cells or bookmark is altered by the replacement by a table!"
                                If ds.BmkRemoveArray.Length > 0 Then
                                    QDAPI.clGuiWrapper.MainWaitingBar.StopProcess()
                                End If
                                Return ErrorMessage

                            Else

                                ' Table-cell mode is entered only when start and end paragraphs
                                ' share the same cell.
                                If StartParagraph.Parent.ElementType = GemBox.Document.ElementType.TableCell Then

                                    If IsNothing(EndParagraph.Parent) Then

                                        ErrorMessage = My.Resources.Resources.CannotAdaptShowHideBookmarks & vbCrLf & vbCrLf & "The bookmark: " & TrueBookmarkName & " is set across several cells or bookmark is altered by the replacement by a table!"
                                        If ds.BmkRemoveArray.Length > 0 Then
                                            QDAPI.clGuiWrapper.MainWaitingBar.StopProcess()
                                        End If
                                        Return ErrorMessage

                                    ElseIf EndParagraph.Parent Is StartParagraph.Parent Then

                                        ParagraphTableCell = DirectCast(EndParagraph.Parent, GemBox.Document.Tables.TableCell)

                                    Else

                                        ' Unlike the cases above, this does not return. The entry
                                        ' then falls through to section mode, and the stored
                                        ' message blocks its removal.
                                        ErrorMessage = My.Resources.Resources.CannotAdaptShowHideBookmarks & vbCrLf & vbCrLf & "The bookmark: " & TrueBookmarkName & " is set across several cells!"

                                    End If

                                End If

                            End If

                            'We look thru the Blocks (Paragraph or table) that are contained into the parent::
                            '- if the current paragraph is in a table (most of the time)
                            '- The current section

                            Dim StartIndex As Integer = -1
                            Dim StartParentSection As GemBox.Document.Section = Nothing

                            ' The container is either the section or the cell. StartIndex and
                            ' EndIndex are then used as block positions inside it, with -1 meaning
                            ' the paragraph was not located.
                            If IsNothing(ParagraphTableCell) Then
                                StartParentSection = GetParentSection(StartParagraph, StartIndex)
                            Else
                                ParagraphTableCell = GetParentTableCell(StartParagraph, StartIndex)
                            End If

                            Dim EndIndex As Integer = -1
                            Dim EndParentSection As GemBox.Document.Section = Nothing

                            If IsNothing(ParagraphTableCell) Then
                                EndParentSection = GetParentSection(EndParagraph, EndIndex)
                            Else
                                ParagraphTableCell = GetParentTableCell(EndParagraph, EndIndex)
                            End If

                            ' In section mode, both ends must be found and must lie in the same
                            ' section. The message names the test variable, not the bookmark.
                            If IsNothing(ParagraphTableCell) AndAlso (Not StartParentSection Is EndParentSection Or StartIndex = -1 Or EndIndex = -1) Then

                                ErrorMessage = My.Resources.Resources.BookmarkIsWrong & " " & TestVariableName

                            Else

                                ' check if the text is across several runs: check where are the bookmark Start and End 
                                ' in the paragraph inlines

                                Dim StartBookmark As GemBox.Document.BookmarkStart = Nothing
                                Dim StartIndexInline As Integer = -1

                                ' Only the paragraph's direct inlines are scanned, and the first
                                ' BookmarkStart with the resolved name wins. StartIndexInline
                                ' stays -1 if none matches.
                                For Each el As GemBox.Document.Element In DirectCast(StartParagraph.Inlines, GemBox.Document.ElementCollection(Of GemBox.Document.Inline))

                                    Select Case el.ElementType
                                        Case GemBox.Document.ElementType.BookmarkStart

                                            If IsNothing(StartBookmark) Then

                                                Dim newBM As GemBox.Document.BookmarkStart = DirectCast(el, GemBox.Document.BookmarkStart)
                                                If newBM.Name = TrueBookmarkName Then
                                                    StartBookmark = newBM
                                                    ' Store the index of the bookmark in the paragraph inline collection
                                                    StartIndexInline = StartParagraph.Inlines.IndexOf(newBM)
                                                End If

                                            End If

                                    End Select

                                Next

                                Dim EndBookmark As GemBox.Document.BookmarkEnd = Nothing
                                Dim EndIndexInline As Integer = -1

                                ' The same scan for the end marker, in the end paragraph.
                                ' EndIndexInline stays -1 if none matches.
                                For Each el As GemBox.Document.Element In DirectCast(EndParagraph.Inlines, GemBox.Document.ElementCollection(Of GemBox.Document.Inline))

                                    Select Case el.ElementType
                                        Case GemBox.Document.ElementType.BookmarkEnd

                                            If IsNothing(EndBookmark) Then

                                                Dim newBM As GemBox.Document.BookmarkEnd = DirectCast(el, GemBox.Document.BookmarkEnd)
                                                If newBM.Name = TrueBookmarkName Then
                                                    EndBookmark = newBM
                                                    ' Store the index of the bookmark in the paragraph inline collection
                                                    EndIndexInline = EndParagraph.Inlines.IndexOf(newBM)
                                                End If

                                            End If

                                    End Select

                                Next

                                ' Removal runs only while no message has been recorded, including
                                ' messages left by earlier entries.
                                If ErrorMessage = "" Then

                                    Try

                                        ' Inversed management of the content of the bookmark
                                        '===================================================
                                        Dim CountPar As Integer = 0
                                        If IsNothing(ParagraphTableCell) Then
                                            ' CountPar is the index of the last block in the
                                            ' chosen container.
                                            CountPar = StartParentSection.Blocks.Count - 1
                                        Else
                                            CountPar = ParagraphTableCell.Blocks.Count - 1
                                        End If

                                        ' Walking from the last block down to the first means each
                                        ' removal shifts only blocks already visited. The end
                                        ' paragraph is handled before the start paragraph, and
                                        ' StartIndex stays valid.
                                        For i As Integer = CountPar To 0 Step -1

                                            ' Blocks outside StartIndex..EndIndex are never
                                            ' touched.
                                            If i <= EndIndex And i >= StartIndex Then
                                                ' Lots have to removed
                                                If i = StartIndex And StartIndex = EndIndex Then

                                                    ' removes thru run indexes
                                                    If StartIndexInline > -1 And EndIndexInline > -1 Then

                                                        ' Start and end are in one paragraph, so the loop
                                                        ' runs End-Start+1 times, always removing at
                                                        ' StartIndexInline as later inlines shift left. With
                                                        ' start 2 and end 5, the original inlines 2, 3, 4
                                                        ' and 5 are removed, markers included.
                                                        For j As Integer = EndIndexInline To StartIndexInline Step -1

                                                            If IsNothing(ParagraphTableCell) Then

                                                                DirectCast(StartParentSection.Blocks(i), GemBox.Document.Paragraph).Inlines.RemoveAt(StartIndexInline)

                                                            Else

                                                                DirectCast(ParagraphTableCell.Blocks(i), GemBox.Document.Paragraph).Inlines.RemoveAt(StartIndexInline)

                                                            End If

                                                        Next

                                                        ' Only one paragraph

                                                        If IsNothing(ParagraphTableCell) Then

                                                            ' The paragraph itself is removed only if nothing
                                                            ' remains in it. This check runs only when both
                                                            ' markers were found.
                                                            If CType(StartParentSection.Blocks(i), GemBox.Document.Paragraph).Inlines.Count = 0 Then
                                                                StartParentSection.Blocks.RemoveAt(i)
                                                            End If

                                                        Else

                                                            If CType(ParagraphTableCell.Blocks(i), GemBox.Document.Paragraph).Inlines.Count = 0 Then
                                                                ParagraphTableCell.Blocks.RemoveAt(i)
                                                            End If

                                                        End If

                                                    End If

                                                ElseIf i = StartIndex Then
                                                    ' removes thru run indexes
                                                    If StartIndexInline > -1 Then

                                                        Dim StartBlockInlineCount As Integer
                                                        If IsNothing(ParagraphTableCell) Then
                                                            StartBlockInlineCount = DirectCast(StartParentSection.Blocks(i), GemBox.Document.Paragraph).Inlines.Count
                                                        Else
                                                            StartBlockInlineCount = DirectCast(ParagraphTableCell.Blocks(i), GemBox.Document.Paragraph).Inlines.Count
                                                        End If

                                                        ' Removes from the start marker to the paragraph's
                                                        ' end by always deleting the last inline. With 7
                                                        ' inlines and the start at 4, three removals delete
                                                        ' 6, 5 and then 4.
                                                        For j As Integer = StartIndexInline To StartBlockInlineCount - 1

                                                            If IsNothing(ParagraphTableCell) Then

                                                                CType(StartParentSection.Blocks(i), GemBox.Document.Paragraph).Inlines.RemoveAt(CType(StartParentSection.Blocks(i), GemBox.Document.Paragraph).Inlines.Count - 1)

                                                            Else

                                                                CType(ParagraphTableCell.Blocks(i), GemBox.Document.Paragraph).Inlines.RemoveAt(CType(ParagraphTableCell.Blocks(i), GemBox.Document.Paragraph).Inlines.Count - 1)

                                                            End If

                                                        Next

                                                    End If

                                                    ' This check runs even when no start marker was
                                                    ' found, so an already empty start paragraph is
                                                    ' still removed.
                                                    If IsNothing(ParagraphTableCell) Then
                                                        If CType(StartParentSection.Blocks(i), GemBox.Document.Paragraph).Inlines.Count = 0 Then
                                                            StartParentSection.Blocks.RemoveAt(i)
                                                        End If
                                                    ElseIf CType(ParagraphTableCell.Blocks(i), GemBox.Document.Paragraph).Inlines.Count = 0 Then
                                                        ParagraphTableCell.Blocks.RemoveAt(i)
                                                    End If

                                                ElseIf i = EndIndex Then
                                                    ' removes thru run indexes
                                                    If EndIndexInline > -1 Then

                                                        ' Deletes EndIndexInline+1 inlines from the front,
                                                        ' which are the original positions 0 through the end
                                                        ' marker. For example, an end at 3 takes 4 removals.
                                                        For j As Integer = EndIndexInline To 0 Step -1

                                                            If IsNothing(ParagraphTableCell) Then

                                                                DirectCast(StartParentSection.Blocks(i), GemBox.Document.Paragraph).Inlines.RemoveAt(0)

                                                            Else

                                                                DirectCast(ParagraphTableCell.Blocks(i), GemBox.Document.Paragraph).Inlines.RemoveAt(0)

                                                            End If

                                                        Next

                                                        ' As with the single-paragraph case, the
                                                        ' empty-paragraph check runs only when the end
                                                        ' marker was found.
                                                        If IsNothing(ParagraphTableCell) Then
                                                            If CType(StartParentSection.Blocks(i), GemBox.Document.Paragraph).Inlines.Count = 0 Then
                                                                StartParentSection.Blocks.RemoveAt(i)
                                                            End If
                                                        ElseIf CType(ParagraphTableCell.Blocks(i), GemBox.Document.Paragraph).Inlines.Count = 0 Then
                                                            ParagraphTableCell.Blocks.RemoveAt(i)
                                                        End If

                                                    End If
                                                Else
                                                    ' Blocks strictly between the start and end
                                                    ' paragraphs are removed whole, whether paragraphs
                                                    ' or tables.
                                                    If IsNothing(ParagraphTableCell) Then
                                                        StartParentSection.Blocks.RemoveAt(i)
                                                    Else
                                                        ParagraphTableCell.Blocks.RemoveAt(i)
                                                    End If
                                                End If
                                            End If

                                        Next

                                    Catch ex As Exception

                                        ' A failure partway, such as a block at StartIndex or
                                        ' EndIndex that is not a Paragraph, keeps the removals
                                        ' already made. The exception text is appended to the
                                        ' message.
                                        ErrorMessage = My.Resources.Resources.CannotAdaptShowHideBookmarks & vbCrLf & vbCrLf & ex.Message

                                    End Try

                                End If

                            End If

                        End If

                    End If

                End If

            End If

        Next

        ' Closes the waiting-bar process opened at the start when the list was non-empty.
        If ds.BmkRemoveArray.Length > 0 Then
            QDAPI.clGuiWrapper.MainWaitingBar.StopProcess()
        End If

        ' An empty string means every matching entry was processed without a recorded problem.
        Return ErrorMessage

        'End added 02 03 2007

    End Function

End Class
End Namespace
