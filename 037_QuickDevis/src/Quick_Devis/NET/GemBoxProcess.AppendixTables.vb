' Finds appendix reference tables in a section of a Word document, records each referenced
' document in the shared Appendixes table, and replaces those tables with empty paragraphs.
' ManageAppendixesTables scans tables within a block range and reads the item and file path from
' rows whose first cell says APPENDIX. It hands them to PushToAppendixArray, which resolves paths
' through AdaptRelativePath and either reuses a row or appends one, returning a bookmark name.
' Appendixes and its counter PositionInAppendixesArray are class state, so rows added here stay
' visible to later calls. GetParentSection and GetParentTableCell locate a paragraph's enclosing
' section or cell and its position there.
Imports GemBox.Document
Imports GemBox.Document.Tables
Imports GemBox.Document.Shapes
Imports GemBox.Document.HeadersFooters

Namespace Quick_Devis.NET
Partial Class GemBoxProcess
    ''' <summary>
    ''' Climbs up to five parent levels from Para until it meets a Section, and returns it with
    ''' PositionInSection set to the index, in the section's Blocks, of the ancestor sitting
    ''' directly under it. For a paragraph inside a table cell the chain is TableCell, TableRow,
    ''' Table, Section, so the position is that of the table. Nothing comes back for a null
    ''' paragraph, a broken chain or deeper nesting, and PositionInSection then keeps its old value.
    ''' </summary>
    Private Function GetParentSection(ByRef Para As Paragraph, ByRef PositionInSection As Integer) As GemBox.Document.Section
        'trouver la ligne qui identifie le premier paragraphe ( dans une section ) de l'appendice. 
        If Not IsNothing(Para) Then
            If IsNothing(Para.Parent) Then
                Return Nothing
            ElseIf Para.Parent.ElementType = ElementType.Section Then
                ' Level one: the paragraph itself is a top-level block of the section.
                PositionInSection = CType(Para.Parent, Section).Blocks.IndexOf(Para)
                GetParentSection = Para.Parent
            Else
                If IsNothing(Para.Parent.Parent) Then
                    Return Nothing
                ElseIf Para.Parent.Parent.ElementType = ElementType.Section Then
                    ' Level two: the index is that of the direct parent, the block that holds the
                    ' paragraph.
                    PositionInSection = CType(Para.Parent.Parent, Section).Blocks.IndexOf(CType(Para.Parent, Block))
                    GetParentSection = Para.Parent.Parent
                Else
                    If IsNothing(Para.Parent.Parent.Parent) Then
                        Return Nothing
                    ElseIf Para.Parent.Parent.Parent.ElementType = ElementType.Section Then
                        PositionInSection = CType(Para.Parent.Parent.Parent, Section).Blocks.IndexOf(CType(Para.Parent.Parent, Block))
                        GetParentSection = Para.Parent.Parent.Parent
                    Else
                        If IsNothing(Para.Parent.Parent.Parent.Parent) Then
                            Return Nothing
                        ElseIf Para.Parent.Parent.Parent.Parent.ElementType = ElementType.Section Then
                            PositionInSection = CType(Para.Parent.Parent.Parent.Parent, Section).Blocks.IndexOf(CType(Para.Parent.Parent.Parent, Block))
                            GetParentSection = Para.Parent.Parent.Parent.Parent
                        Else
                            If IsNothing(Para.Parent.Parent.Parent.Parent.Parent) Then
                                Return Nothing
                            ElseIf Para.Parent.Parent.Parent.Parent.Parent.ElementType = ElementType.Section Then
                                PositionInSection = CType(Para.Parent.Parent.Parent.Parent.Parent, Section).Blocks.IndexOf(CType(Para.Parent.Parent.Parent.Parent, Block))
                                GetParentSection = Para.Parent.Parent.Parent.Parent.Parent
                            Else
                                Return Nothing
                            End If
                        End If
                    End If
                End If
            End If
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Same climb as GetParentSection, but it stops at the first TableCell and reports the index,
    ''' within that cell's Blocks, of the ancestor right below it. A paragraph placed directly in a
    ''' cell gives its own index. Outside a cell or beyond five levels, Nothing is returned and
    ''' PositionInTableCell keeps its old value.
    ''' </summary>
    Private Function GetParentTableCell(ByRef Para As Paragraph, ByRef PositionInTableCell As Integer) As GemBox.Document.Tables.TableCell
        'trouver la ligne qui identifie le premier paragraphe ( dans une section ) de l'appendice. 
        If Not IsNothing(Para) Then
            If IsNothing(Para.Parent) Then
                GetParentTableCell = Nothing
            ElseIf Para.Parent.ElementType = ElementType.TableCell Then
                PositionInTableCell = CType(Para.Parent, Tables.TableCell).Blocks.IndexOf(Para)
                GetParentTableCell = Para.Parent
            Else
                If IsNothing(Para.Parent.Parent) Then
                    GetParentTableCell = Nothing
                ElseIf Para.Parent.Parent.ElementType = ElementType.TableCell Then
                    PositionInTableCell = CType(Para.Parent.Parent, Tables.TableCell).Blocks.IndexOf(CType(Para.Parent, Block))
                    GetParentTableCell = Para.Parent.Parent
                Else
                    If IsNothing(Para.Parent.Parent.Parent) Then
                        GetParentTableCell = Nothing
                    ElseIf Para.Parent.Parent.Parent.ElementType = ElementType.TableCell Then
                        PositionInTableCell = CType(Para.Parent.Parent.Parent, Tables.TableCell).Blocks.IndexOf(CType(Para.Parent.Parent, Block))
                        GetParentTableCell = Para.Parent.Parent.Parent
                    Else
                        If IsNothing(Para.Parent.Parent.Parent.Parent) Then
                            GetParentTableCell = Nothing
                        ElseIf Para.Parent.Parent.Parent.Parent.ElementType = ElementType.TableCell Then
                            PositionInTableCell = CType(Para.Parent.Parent.Parent.Parent, Tables.TableCell).Blocks.IndexOf(CType(Para.Parent.Parent.Parent, Block))
                            GetParentTableCell = Para.Parent.Parent.Parent.Parent
                        Else
                            If IsNothing(Para.Parent.Parent.Parent.Parent.Parent) Then
                                GetParentTableCell = Nothing
                            ElseIf Para.Parent.Parent.Parent.Parent.Parent.ElementType = ElementType.TableCell Then
                                PositionInTableCell = CType(Para.Parent.Parent.Parent.Parent.Parent, Tables.TableCell).Blocks.IndexOf(CType(Para.Parent.Parent.Parent.Parent, Block))
                                GetParentTableCell = Para.Parent.Parent.Parent.Parent.Parent
                            Else
                                GetParentTableCell = Nothing
                            End If
                        End If
                    End If
                End If
            End If
        Else
            GetParentTableCell = Nothing
        End If
    End Function
    ''' <summary>
    ''' A table is an appendix table when its index in MySection.Blocks lies between
    ''' StartParagraphPosition and EndParagraphPosition inclusive, its last row has three columns
    ''' and its first column holds a run reading APPENDIX. Its rows feed PushToAppendixArray with
    ''' the second column as item and the third as file path, and the table itself is swapped for an
    ''' empty paragraph.
    ''' </summary>
    Private Sub ManageAppendixesTables(ByVal MySection As GemBox.Document.Section, ByVal DocumentToInsertFrom As GemBox.Document.DocumentModel, ByVal StartParagraphPosition As Integer, ByVal EndParagraphPosition As Integer)
        ' ici le 08/05/2018 pour virer les tables d'information sur les appendices
        'il faut tester si c'est une table qui a une question quick, une réponse utilisateur et une réponse additionnelle
        Dim Tables(10000) As Tables.Table
        Dim PositionInAppendixesTablesArray As Integer = 0
        Dim Pos As Integer
        Dim MyTable As Tables.Table
        Dim ThisCell As Tables.TableRow
        ' Tables are listed at any depth, but only those whose position in the section's own
        ' Blocks falls within the range are handled.
        For Each MyTable In MySection.GetChildElements(True, ElementType.Table)
            Pos = MySection.Blocks.IndexOf(MyTable)
            If Pos >= StartParagraphPosition And Pos <= EndParagraphPosition Then
                If GetColumnCountOfLastRow(MyTable) = 3 And MyTable.Rows.Count > 0 Then
                    ' Makes sure a table is stored once even if several of its rows are appendix
                    ' rows.
                    Dim mem As Boolean = False
                    For Each ThisCell In MyTable.Rows
                        Dim cel As Tables.TableCell = ThisCell.Cells(0)
                        ' Each run is tested on its own, so APPENDIX must sit in a single run;
                        ' case is ignored after CR, LF and tab characters are stripped and the
                        ' text is trimmed.
                        For Each par As GemBox.Document.Run In cel.GetChildElements(True, ElementType.Run)
                            Dim Txt As String = par.Text
                            Txt = ClGemBoxInAPI.RemoveChar13and10and9(Txt)
                            Txt = Trim(Txt)
                            If UCase(Txt) = "APPENDIX" Then
                                If mem = False Then
                                    Tables(PositionInAppendixesTablesArray) = MyTable
                                    PositionInAppendixesTablesArray = PositionInAppendixesTablesArray + 1
                                    If PositionInAppendixesTablesArray > 10000 Then PositionInAppendixesTablesArray = 10000
                                    mem = True
                                End If
                                ' Collection happens only when appendixes are enabled; the table
                                ' is still recorded for replacement either way.
                                If ds.AddAppendixes > 0 Then
                                    'traiter la table
                                    Dim item As String = ""
                                    Dim pathofdoc As String = ""
                                    Dim p As GemBox.Document.Run
                                    ' Runs are trimmed and joined with no separator, so text split
                                    ' across runs is glued together.
                                    For Each p In ThisCell.Cells(1).GetChildElements(True, ElementType.Run)
                                        item = item & Trim(p.Text)
                                    Next
                                    item = ClGemBoxInAPI.RemoveChar13and10and9(item)
                                    item = Trim(item)
                                    Dim p2 As GemBox.Document.Run
                                    For Each p2 In ThisCell.Cells(2).GetChildElements(True, ElementType.Run)
                                        pathofdoc = pathofdoc & Trim(p2.Text)
                                    Next
                                    pathofdoc = ClGemBoxInAPI.RemoveChar13and10and9(pathofdoc)
                                    pathofdoc = Trim(pathofdoc)
                                    ' A row with no path is skipped; Exit For only leaves the run
                                    ' loop, so the next row is still read.
                                    If Trim(pathofdoc) = "" Then Exit For
                                    PushToAppendixArray(item, pathofdoc)
                                End If
                                ' Once a row has matched, its remaining runs are not checked.
                                Exit For
                            End If
                        Next
                    Next
                End If
            End If
        Next
        Dim r As Integer
        ' Walks the stored tables backwards; empty slots are skipped.
        For r = PositionInAppendixesTablesArray To 0 Step -1
            If Not IsNothing(Tables(r)) Then
                Dim Position As Integer = MySection.Blocks.IndexOf(Tables(r))
                ' Putting a paragraph in the table's place keeps the block count, so the positions
                ' of the other blocks stay the same.
                MySection.Blocks.RemoveAt(Position)
                Dim para As New GemBox.Document.Paragraph(DocumentToInsertFrom)
                MySection.Blocks.Insert(Position, para)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A path starting with ".." has those two characters replaced by a base folder: a fixed folder
    ''' when a debugger is attached, the application startup path otherwise. For example
    ''' "..\Docs\a.pdf" becomes the startup path followed by "\Docs\a.pdf". Padding with spaces
    ''' keeps Left and Mid working on strings shorter than two characters. Other paths return
    ''' unchanged.
    ''' </summary>
    Private Function AdaptRelativePath(ByVal MyFileName As String) As String
        If Left(MyFileName & Space(2), 2) = ".." Then
            If System.Diagnostics.Debugger.IsAttached Then
                MyFileName = "C:\Pro\7.00 sources files\Shared\QDV" & Trim(Mid(MyFileName & Space(3), 3))
            Else
                MyFileName = LorsaTro.Common.CommonUtility.ApplicationStartupPath() & Trim(Mid(MyFileName & Space(3), 3))
            End If
        End If
        Return MyFileName
    End Function

    ''' <summary>
    ''' Registers an appendix and returns the bookmark name that refers to it, or an empty string
    ''' when appendixes are off or the counter is past 10000. Each Appendixes row stores the item
    ''' (0), the resolved path list (1), the bookmark name (2), chapter bookmarks (3), chapter
    ''' titles (4) and the hex index given by the caller (5).
    ''' </summary>
    Private Function PushToAppendixArray(ByVal Item As String, ByVal File As String, Optional ByVal HexIndexWhenPushedFromAMinute As String = "") As String
        ' File contains full path and file name ( even if the last part of the path is not implicitly joined à the path )
        If PositionInAppendixesArray > 10000 Then Return ""
        If ds.AddAppendixes = 0 Then Return ""
        ' The path list is lower-cased before it is split, so matching against stored rows ignores
        ' case; the base folder added later by AdaptRelativePath is not lower-cased.
        Dim FU As String = Trim(LCase(ClGemBoxInAPI.RemoveChar13and10and9(File)))
        ' Several files may be given, separated by "|". Each part is trimmed and resolved, then
        ' the parts are rejoined without spaces, e.g. "..\A.pdf | B.doc" gives the base folder &
        ' "\a.pdf|b.doc".
        Dim FU2() As String = Split(FU, "|")
        FU = ""
        Dim Count As Integer
        For Count = 0 To FU2.Length - 1
            Dim m As String = Trim(FU2(Count))
            m = AdaptRelativePath(m)
            If Count < FU2.Length - 1 Then
                FU = FU & m & "|"
            Else
                FU = FU & m
            End If
        Next
        Dim No As String = Trim(ClGemBoxInAPI.RemoveChar13and10and9(Item))
        ' Unless duplicates are wanted, a row with the same item and path is reused and its
        ' existing name returned, so two tables pointing at the same file share one appendix.
        If Not ds.MustDuplicateAppendixes Then
            Dim i As Integer
            ' Scans every slot up to 10000, including unused ones.
            For i = 0 To 10000
                If Appendixes(i, 1) = FU And Appendixes(i, 0) = No Then
                    If GetTrackOfChaptersInAppendixes = True Then
                        If Appendixes(i, 3) <> "" Then
                            'V9 je vérifie si ce n'est pas déjà la source de ce chapitre!
                            If InStr(Appendixes(i, 3), "QDVBmk" & MyOwnBookmark.ToString & "|") = 0 Then
                                Appendixes(i, 3) = Appendixes(i, 3) & "QDVBmk" & MyOwnBookmark.ToString & "|"
                                Appendixes(i, 4) = Appendixes(i, 4) & RemoveSpecialCharacters(MyOwnBookmarkText) & "|"
                                Appendixes(i, 5) = Appendixes(i, 5)
                            End If
                        Else
                            ' Column 5 is written here only when the first chapter is attached to
                            ' a reused row.
                            Appendixes(i, 3) = "QDVBmk" & MyOwnBookmark.ToString & "|"
                            Appendixes(i, 4) = RemoveSpecialCharacters(MyOwnBookmarkText) & "|"
                            Appendixes(i, 5) = HexIndexWhenPushedFromAMinute
                        End If
                    End If
                    PushToAppendixArray = Appendixes(i, 2)
                    Exit Function
                End If
            Next
        End If
        Appendixes(PositionInAppendixesArray, 0) = No
        Appendixes(PositionInAppendixesArray, 1) = FU
        ' New names follow the row index, e.g. the fourth appendix (row 3) is named
        ' "QDV_Appendix_3".
        Appendixes(PositionInAppendixesArray, 2) = "QDV_Appendix_" & PositionInAppendixesArray.ToString
        If GetTrackOfChaptersInAppendixes = True Then
            Appendixes(PositionInAppendixesArray, 3) = "QDVBmk" & MyOwnBookmark.ToString & "|"
            Appendixes(PositionInAppendixesArray, 4) = RemoveSpecialCharacters(MyOwnBookmarkText) & "|"
        End If
        Appendixes(PositionInAppendixesArray, 5) = HexIndexWhenPushedFromAMinute
        ' The counter moves only after the row is filled, and the name returned is read back from
        ' the row just written.
        PositionInAppendixesArray += 1
        PushToAppendixArray = Appendixes(PositionInAppendixesArray - 1, 2)
    End Function
End Class
End Namespace
