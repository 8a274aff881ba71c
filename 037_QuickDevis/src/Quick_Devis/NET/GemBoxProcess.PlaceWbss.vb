' Builds one Word table per WBS pattern in ds and puts it where that pattern's bookmark sits in
' the GemBox document. The rows come from the BoQ grid of frmEstimate.wbViewBoQ. PlaceWBSs finds
' the bookmark and clones the pattern's template table. It then walks the BoQ rows, using
' PopulateWBSRow for WBS and closing rows, InsertABlankRow for spacers, InsertChildDocumentWBS for
' attached documents, and GetRowInfo with PopulateTableFromMinute for minutes. After that it
' removes the template rows, applies borders, row heights and the document-only filter, and swaps
' the bookmark paragraph for the table. Processing stops at the first pattern whose bookmark is
' unusable and returns a formatted message; an empty string means every pattern was handled.
Imports GemBox.Document
Imports GemBox.Document.Tables
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports System.Data.SQLite
Imports System.IO
Imports System.Linq
Imports Ixdaza

Imports GemBox
Imports Qdv.PdfLibrary
Imports NewAllFieldsInPdf
Imports Dispatcher

Namespace Quick_Devis.NET
Partial Friend Class GemBoxProcess

#Region "WBSs"

    ''' <summary>
    '''     Insertion des WBSs
    ''' </summary>
    Private Function PlaceWBSs() As String
        ' Sheet 0 of the active BoQ workbook holds the row-control columns (220 to 228) that drive
        ' the whole placement. All reads go through the IValues view bsv rather than the worksheet
        ' cells.
        Dim bs As IWorksheet = frmEstimate.wbViewBoQ.ActiveWorkbook.Worksheets(0)
        Dim Minutess As IWorksheet = frmEstimate.wbViewBoQ.ActiveWorkbook.Worksheets(1)
        Dim bsv As IValues = bs
        Dim Minutesv As IValues = Minutess
        Dim displayedInfoMsg = False
        ' Class-level state used by the row helpers: it is set once here, before any pattern is
        ' processed.
        ColLocDescr = GetColumnWithDescriptionLocalized()
        ' Patterns are handled in order. A missing bookmark returns at once, so later patterns are
        ' then not placed at all.
        For i As Integer = 0 To ds.PatternWBS.Count - 1
            ' For patterns with minutes, the formatted minutes sheet is stored in class fields,
            ' where the minutes helpers read it while this pattern is processed.
            If ds.PatternWBS(i).ContainsMinutes Then
                MinutesOfWBSSheet = GetAndFormatWBSSheet(i)
                MinutesofWBSValues = MinutesOfWBSSheet
            End If
            Dim oBookmark As GemBox.Document.Bookmark = Nothing
            For Each bkm As GemBox.Document.Bookmark In document.Bookmarks
                ' Bookmark names match case-insensitively and ignore surrounding spaces; the first
                ' match wins.
                If Trim(UCase(bkm.Name)) = Trim(UCase(ds.PatternWBS(i).BookmarkName)) Then
                    oBookmark = bkm
                    Exit For
                End If
            Next
            If Not IsNothing(oBookmark) Then
                ' Reset for each pattern: it becomes True only once an Options-area WBS line has
                ' been placed. At the end it decides whether an Options table is inserted at all.
                displayedInfoMsg = False
                ' The template is deep-cloned so that the stored pattern stays untouched and can
                ' be used again. Row positions in the template matter: the header row (if
                ' HasHeader) comes first, then the WBS pattern row, then the minutes row when
                ' ContainsMinutes, and the total row last when HasTotalLine.
                Dim WBSTableModel As GemBox.Document.Tables.Table = ds.PatternWBS(i).Pattern.Clone(True)
                Dim objPar As GemBox.Document.Paragraph = oBookmark.Start.Parent
                ' A bookmark whose start has no parent paragraph, or whose paragraph has no
                ' section, can't be replaced. IgnoreMissingBookmark decides between skipping this
                ' pattern and failing the whole call.
                If IsNothing(objPar) Then
                    If ds.PatternWBS(i).IgnoreMissingBookmark Then
                        Continue For
                    Else
                        Return String.Format(My.Resources.Resources.BookmarkNotValid, oBookmark.Name)
                    End If
                End If
                Dim objSect As GemBox.Document.Section = objPar.Parent
                If IsNothing(objSect) Then
                    If ds.PatternWBS(i).IgnoreMissingBookmark Then
                        Continue For
                    Else
                        Return String.Format(My.Resources.Resources.BookmarkNotValid, oBookmark.Name)
                    End If
                End If
                ' Position of the bookmark paragraph among the section blocks. The finished table
                ' and the optional spacer paragraphs are inserted just after it, and then the
                ' paragraph itself is removed.
                Dim index As Integer = objSect.Blocks.IndexOf(objPar)
                Dim WBSboqPattern As PatternForWBS = ds.PatternWBS(i)
                Dim hexIndex As String = ""
                Dim wbsBeginAtRow As Integer = 0
                Dim LineWbsAtRows As Integer = 0
                Dim WBSEndAtRow As Integer = 0
                Dim IdAtWBS As Integer = 0
                ' IdAtWBS comes from column 228 of row 2 and is made zero-based by subtracting 1.
                ' It is passed to PopulateWBSRow for every lot line.
                If Not IsNothing(bsv(2, 228)) Then
                    IdAtWBS = bsv(2, 228).Number - 1
                End If

                'recherche le niveau minimum pour les lignes d'entête de déclinaison
                'boucle qui place les WBSs et les Minutes dans le sous-tableau
                Dim contRowInWord As Integer = 0
                ' contRowInWord is a running count of table rows, handed to
                ' InsertChildDocumentWBS. It starts past the template rows: 3 without a header, 4
                ' with one.
                If Not ds.PatternWBS(i).HasHeader Then
                    contRowInWord = 3
                Else
                    contRowInWord = 4
                End If
                ' One slot per indentation level (index = level - 1). Each slot holds the
                ' zero-based end row of an open WBS whose closing row is still owed; 0 means
                ' nothing is pending.
                Dim MinDeclinableLvl As Integer() = {0, 0, 0, 0, 0, 0, 0, 0}
                Dim PreviousDeclaredLvl As Integer = 0
                Dim RowWithMinutes As GemBox.Document.Tables.TableRow = Nothing
                Dim PatternRowModel As GemBox.Document.Tables.TableRow = Nothing
                Dim InsertedBlankLine As Boolean = False

                Dim byRowTableRowModel As Integer = 2
                ' RemoveTitleRows starts the BoQ scan one row later, at row 3 instead of row 2.
                If ds.PatternWBS(i).RemoveTitleRows Then
                    byRowTableRowModel = 3
                Else
                    byRowTableRowModel = 2
                End If
                'boucle de lecture de la BoQ
                For byRow As Integer = byRowTableRowModel To 65536
                    If IsNothing(bsv(byRow, 220)) Then Exit For
                    hexIndex = bsv(byRow, 220).Text
                    Dim hasLineInLot As Boolean = False
                    ' A positive column 224 marks the row as having lot lines. This flag sends the
                    ' row either to the Core table or to the Options table.
                    If Not IsNothing(bsv(byRow, 224)) Then
                        If bsv(byRow, 224).Number > 0 Then
                            hasLineInLot = True
                        End If
                    End If
                    ' One-element arrays that GetLocalizedDescriptionsAndUnits fills for this hex
                    ' index. They are later read per lot line with a bounds check, so shorter
                    ' arrays just give empty text.
                    Dim Descriptions(0) As String
                    Dim Units(0) As String
                    GetLocalizedDescriptionsAndUnits(hexIndex, i, Descriptions, Units)
                    Dim CurrentLvl As Integer = GetLevel(hexIndex)
                    ' Rows deeper than IndentationLevel + 1 are skipped completely. They neither
                    ' produce rows nor update PreviousDeclaredLvl or the pending levels.
                    If CurrentLvl <= ds.PatternWBS(i).IndentationLevel + 1 Then
                        'boucle de placement des lignes intermédiaires
                        If CurrentLvl < PreviousDeclaredLvl Then
                            For LvlE As Integer = 7 To CurrentLvl - 1 Step -1
                                If MinDeclinableLvl(LvlE) > 0 Then
                                    Dim RowToPlace As GemBox.Document.Tables.TableRow = Nothing
                                    If ds.PatternWBS(i).HasHeader Then
                                        RowToPlace = WBSTableModel.Rows.Item(1).Clone(True)
                                    Else
                                        RowToPlace = WBSTableModel.Rows.Item(0).Clone(True)
                                    End If
                                    ' A closing row gets only the stored end row; the other
                                    ' arguments are zero, False or Nothing.
                                    PopulateWBSRow(RowToPlace, MinDeclinableLvl(LvlE), i, 0, 0, False, False, Nothing, Nothing, Nothing)
                                    ' Without a total line, rows are appended. With one, they go
                                    ' just before the last row so that the total row stays at the
                                    ' bottom; every insertion below follows this rule.
                                    If Not ds.PatternWBS(i).HasTotalLine Then
                                        WBSTableModel.Rows.Add(RowToPlace)
                                    Else
                                        WBSTableModel.Rows.Insert(WBSTableModel.Rows.Count - 1, RowToPlace)
                                    End If
                                    MinDeclinableLvl(LvlE) = 0
                                    contRowInWord += 2
                                    InsertABlankRow(WBSTableModel, i)
                                End If
                            Next
                        End If


                        ' Core patterns take only WBS rows without lot lines, and Options patterns
                        ' take only rows with them. Any other row adds no lines, but its level is
                        ' still tracked below.
                        If (Not hasLineInLot And ds.PatternWBS(i).Area = AreaOfWBS.Core) Or (hasLineInLot And ds.PatternWBS(i).Area = AreaOfWBS.Options) Then
                            wbsBeginAtRow = 0
                            If Not IsNothing(bsv(byRow, 226)) Then
                                ' Columns 226 and 228 hold one-based row numbers and become
                                ' zero-based here; column 227 is the number of lines to place. For
                                ' example, 11 in column 226 and 3 in column 227 populate rows 10,
                                ' 11 and 12.
                                wbsBeginAtRow = bsv(byRow, 226).Number - 1
                            End If
                            LineWbsAtRows = 0
                            If Not IsNothing(bsv(byRow, 227)) Then
                                LineWbsAtRows = bsv(byRow, 227).Number
                            End If
                            WBSEndAtRow = 0
                            If Not IsNothing(bsv(byRow, 228)) Then
                                WBSEndAtRow = bsv(byRow, 228).Number - 1
                            End If
                            Dim hasMinutesBegin As Boolean = False
                            If Not IsNothing(bsv(byRow, 221)) Then
                                If bsv(byRow, 221).Number = 1 Then hasMinutesBegin = True
                            End If
                            Dim IsTotalRow As Boolean = False
                            If Not IsNothing(bsv(byRow, 223)) Then
                                If bsv(byRow, 223).Number = 1 Then IsTotalRow = True
                            End If
                            Dim procededocuments As String() = Nothing
                            'insert lot lines
                            If (wbsBeginAtRow > 0 And LineWbsAtRows > 0) Then
                                ' Runs LineWbsAtRows times, with ContLine going from 0 to
                                ' LineWbsAtRows - 1.
                                For ContLine As Integer = 0 To LineWbsAtRows + 1 - 2
                                    Dim RowToPlace As GemBox.Document.Tables.TableRow = Nothing
                                    ' A fresh pattern row, and a fresh minutes row if needed, are
                                    ' cloned from the template for each line. The positions depend
                                    ' on HasHeader: 1 and 2 with a header, 0 and 1 without.
                                    If ds.PatternWBS(i).HasHeader Then
                                        RowToPlace = WBSTableModel.Rows.Item(1).Clone(True)
                                        If ds.PatternWBS(i).ContainsMinutes Then
                                            RowWithMinutes = WBSTableModel.Rows.Item(2).Clone(True)
                                        End If
                                    Else
                                        RowToPlace = WBSTableModel.Rows.Item(0).Clone(True)
                                        If ds.PatternWBS(i).ContainsMinutes Then
                                            RowWithMinutes = WBSTableModel.Rows.Item(1).Clone(True)
                                        End If
                                    End If

                                    Dim ColLocDesc As String = ""
                                    Dim ColLocUnit As String = ""
                                    If Descriptions.Length > ContLine Then ColLocDesc = Descriptions(ContLine)
                                    If Units.Length > ContLine Then ColLocUnit = Units(ContLine)

                                    ' A single blank row goes before the first lot line of the
                                    ' whole table, because InsertedBlankLine is never reset within
                                    ' a pattern.
                                    If Not InsertedBlankLine Then
                                        InsertABlankRow(WBSTableModel, i)
                                        contRowInWord += 1
                                        InsertedBlankLine = True
                                    End If
                                    ' The sixth argument is True only for the first line of a WBS
                                    ' at the deepest shown level (IndentationLevel + 1).
                                    ' procededocuments is passed in as Nothing and is checked
                                    ' after the loop.
                                    PopulateWBSRow(RowToPlace, wbsBeginAtRow + ContLine, i, WBSEndAtRow, IdAtWBS, CBool(IIf(ContLine = 0, IIf(CurrentLvl = ds.PatternWBS(i).IndentationLevel + 1, True, False), False)), False, ColLocDesc, ColLocUnit, procededocuments)

                                    ' Records that an Options-area line was really placed, so the
                                    ' Options table is kept at the end.
                                    If Not displayedInfoMsg AndAlso (hasLineInLot And ds.PatternWBS(i).Area = AreaOfWBS.Options) Then
                                        displayedInfoMsg = True
                                    End If
                                    contRowInWord += 1
                                    If Not ds.PatternWBS(i).HasTotalLine Then
                                        WBSTableModel.Rows.Add(RowToPlace)
                                        ' The first line's row is kept as PatternRowModel. Its
                                        ' cells later give the totals and placeholder values of
                                        ' the minutes summary row. With a total line, the freshly
                                        ' inserted row sits at Count - 2, just above the total.
                                        If ds.PatternWBS(i).ContainsMinutes And ContLine = 0 Then
                                            PatternRowModel = WBSTableModel.Rows.Item(WBSTableModel.Rows.Count - 1)
                                        End If
                                    Else
                                        WBSTableModel.Rows.Insert(WBSTableModel.Rows.Count - 1, RowToPlace)
                                        If ds.PatternWBS(i).ContainsMinutes And ContLine = 0 Then
                                            PatternRowModel = WBSTableModel.Rows.Item(WBSTableModel.Rows.Count - 2)
                                        End If
                                    End If
                                Next

                                ' Attached documents are added only when the pattern includes
                                ' documents at WBS level. The documents returned in
                                ' procededocuments come first, then the embedded _Document blob of
                                ' this WBS.
                                If ds.PatternWBS(i).IncudeDocuments = IncludeDocumentsValues.Wbs Or ds.PatternWBS(i).IncudeDocuments = IncludeDocumentsValues.WbsAndMinutes Then
                                    If Not IsNothing(procededocuments) Then
                                        For wbsproceddoc As Integer = 0 To UBound(procededocuments)
                                            InsertChildDocumentWBS(procededocuments(wbsproceddoc), WBSTableModel, contRowInWord, i)
                                        Next
                                    End If

                                    ' The blob is looked up by progress statement and hex index
                                    ' through bound parameters, joining the BOQ row to its
                                    ' free-column value for the _Document column.
                                    Dim strSQL As String = "WHERE ProgressStatementItBelongs = @ProgressStatement AND ColumnID = '_Document' AND BOQHexIndex = @HexIndex"
                                    Dim SQLCMDdocfile As New SQLiteCommand("Select Anydocument,TextValue from BOQ b Inner Join DataBoQFreeCols d ON b.RowID = d.IDInBoQ " & strSQL, estimate.EstimateConnection)
                                    SQLCMDdocfile.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                                    SQLCMDdocfile.Parameters.AddWithValue("@HexIndex", hexIndex)
                                    Dim SQLADdocfile As New SQLiteDataAdapter(SQLCMDdocfile)
                                    Dim dtdocfile As New DataTable
                                    SQLADdocfile.Fill(dtdocfile)
                                    SQLADdocfile.Dispose()
                                    SQLCMDdocfile.Dispose()
                                    ' Only exactly one match is used. No match, or several, means
                                    ' no embedded document is inserted.
                                    If dtdocfile.Rows.Count = 1 Then
                                        Dim ImgByte As Byte() = CType(dtdocfile.Rows(0).Item("Anydocument"), Byte())
                                        ' The blob is written to a temporary .docx only when it
                                        ' holds bytes. The file is inserted into the table and
                                        ' deleted right after, so nothing is left in the temp
                                        ' folder.
                                        Dim AnyDocumentPath As String = frmEstimate.MyAPI.GetQdvTempFileName("docx", "QDVtemp_", False)
                                        If ImgByte.Length > 0 Then
                                            estimate.MyAPI.MyBlobManager.ByteArrayToFile(ImgByte, AnyDocumentPath)
                                        End If
                                        If AnyDocumentPath <> "" Then
                                            InsertChildDocumentWBS(AnyDocumentPath, WBSTableModel, contRowInWord, i)
                                            File.Delete(AnyDocumentPath)
                                        End If
                                    End If

                                End If

                                ' Blank spacer after the lot lines and any documents, placed
                                ' whether or not minutes follow.
                                contRowInWord += 1
                                InsertABlankRow(WBSTableModel, i)

                                If ds.PatternWBS(i).ContainsMinutes Then
                                    'insert minutes lines

                                    If hasMinutesBegin Then
                                        ' création de la requete
                                        Dim VarColsMinutesL As New Dictionary(Of String, Dictionary(Of Integer, Object))
                                        Dim minutesColIDList = ds.PatternWBS(i).ColumnIDForMinutesOfWBS
                                        For j = 0 To minutesColIDList.Length - 1
                                            Dim mcID As String = minutesColIDList(j)
                                            ' Blank IDs are skipped, and keys are added only once,
                                            ' so an ID configured twice requests its column once.
                                            If mcID = "" Then Continue For
                                            If Not VarColsMinutesL.ContainsKey(mcID) Then VarColsMinutesL.Add(mcID, Nothing)
                                            If VarcolsMinutes.ContainsKey(mcID) Then
                                                Dim tkfield As String = estimate.GetTakeForcedField(VarcolsMinutes(mcID))
                                                If tkfield <> "" Then
                                                    If Not VarColsMinutesL.ContainsKey(tkfield) Then
                                                        VarColsMinutesL.Add(tkfield, Nothing)
                                                    End If
                                                End If
                                            End If
                                            ' The generic Description and Unit IDs also pull in
                                            ' the class-level DescriptionField and UnitField
                                            ' columns when those are set.
                                            If mcID = "Description" Then
                                                If DescriptionField = "" Then Continue For
                                                If VarColsMinutesL.ContainsKey(DescriptionField) Then Continue For
                                                VarColsMinutesL.Add(DescriptionField, Nothing)
                                            ElseIf mcID = "Unit" Then
                                                If UnitField = "" Then Continue For
                                                If VarColsMinutesL.ContainsKey(UnitField) Then Continue For
                                                VarColsMinutesL.Add(UnitField, Nothing)
                                            End If
                                        Next
                                        ' Columns PopulateTableFromMinute needs no matter what the
                                        ' pattern shows: quantity, grouping, visibility, depth,
                                        ' line number and embedded-document data.
                                        If Not VarColsMinutesL.ContainsKey("Quantity") Then VarColsMinutesL.Add("Quantity", Nothing)
                                        If Not VarColsMinutesL.ContainsKey("FreeField") Then VarColsMinutesL.Add("FreeField", Nothing)
                                        If Not VarColsMinutesL.ContainsKey("IsGroupHeader") Then VarColsMinutesL.Add("IsGroupHeader", Nothing)
                                        If Not VarColsMinutesL.ContainsKey("EmbeddedWord") Then VarColsMinutesL.Add("EmbeddedWord", Nothing)
                                        If Not VarColsMinutesL.ContainsKey("LineNumber") Then VarColsMinutesL.Add("LineNumber", Nothing)
                                        If Not VarColsMinutesL.ContainsKey("SetVisibility") Then VarColsMinutesL.Add("SetVisibility", Nothing)
                                        If Not VarColsMinutesL.ContainsKey("SetDepth") Then VarColsMinutesL.Add("SetDepth", Nothing)
                                        If Not VarColsMinutesL.ContainsKey("ReferenceToInternalArticle") Then VarColsMinutesL.Add("ReferenceToInternalArticle", Nothing)
                                        If Not VarColsMinutesL.ContainsKey("WBS_HexIndex") Then VarColsMinutesL.Add("WBS_HexIndex", Nothing)
                                        AddAppendixFieldsIfNeeded(VarColsMinutesL)
                                        ' The sort key column is requested too, so that the
                                        ' minutes can be ordered by it.
                                        If ds.PatternWBS(i).SortByKeyField <> "" Then
                                            If Not VarColsMinutesL.ContainsKey(ds.PatternWBS(i).SortByKeyField) Then
                                                VarColsMinutesL.Add(ds.PatternWBS(i).SortByKeyField, Nothing)
                                            End If
                                        End If
                                        ' ExpandGroups gives False and CollapseGroups gives True.
                                        ' Any other setting follows the document-wide choice of
                                        ' including minutes by groups.
                                        Dim alsoAllAutoGroups As Boolean = False
                                        Select Case ds.PatternWBS(i).ExpandGroups
                                            Case ShouldExpandGroups.ExpandGroups
                                                alsoAllAutoGroups = False
                                            Case ShouldExpandGroups.CollapseGroups
                                                alsoAllAutoGroups = True
                                            Case Else
                                                alsoAllAutoGroups = (ds.IncludeMinutes = IncludeMinutesValues.Groups)
                                        End Select
                                        ' Loads the minutes under this hex index with the
                                        ' requested columns and returns how many rows were found.
                                        ' Nothing is added when it finds none.
                                        Dim innerrowstotal As Integer = estimate.GetRowInfo(hexIndex, -1, -1, VarColsMinutesL, alsoAllAutoGroups, False, False, True, QDAPI.Estimate.KindAndNames.CT_FULL, False, 0, False, False, False)
                                        If innerrowstotal > 0 Then
                                            contRowInWord += 1
                                            InsertABlankRow(WBSTableModel, i)

                                            Dim contRowInMinutes As Integer = 0

                                            Dim fichiers As String() = Nothing
                                            'rajout des minutes dans la table
                                            contRowInMinutes = PopulateTableFromMinute(WBSTableModel,
                                                                                        hexIndex,
                                                                                        contRowInMinutes + 1,
                                                                                        VarColsMinutesL,
                                                                                        innerrowstotal,
                                                                                        True,
                                                                                        i,
                                                                                        1,
                                                                                        fichiers)
                                            contRowInWord += 1
                                            'fin du placement des minutes 
                                            InsertABlankRow(WBSTableModel, i)

                                            ' Builds the minutes summary row one column at a time,
                                            ' drawing on PatternRowModel, the first lot line
                                            ' placed for this WBS.
                                            For g As Integer = 0 To ds.PatternWBS(i).Fields.Count - 1
                                                ' Total columns move their text out of the lot line
                                                ' into the summary row. The lot-line cell is emptied
                                                ' by removing its first block once per block it
                                                ' held.
                                                If ds.PatternWBS(i).ShowAsTotalFieldOfMinutesOfWBS(g) Then
                                                    Dim Cont As String = GetWholeTextInCell(PatternRowModel.Cells(g))
                                                    For ContrMin As Integer = 0 To PatternRowModel.Cells(g).Blocks.Count - 1
                                                        PatternRowModel.Cells(g).Blocks.RemoveAt(0)
                                                    Next
                                                    ' The new paragraph is put first, and all other
                                                    ' blocks are removed, so the cell ends up holding
                                                    ' only that text.
                                                    Dim par = ClGemBoxInAPI.PlaceTextInCell(RowWithMinutes.Cells(g), Cont, document)
                                                    RowWithMinutes.Cells(g).Blocks.Insert(0, par)
                                                    Do While RowWithMinutes.Cells(g).Blocks.Count > 1
                                                        RowWithMinutes.Cells(g).Blocks.RemoveAt(1)
                                                    Loop
                                                Else
                                                    Dim Cont As String = ""
                                                    ' The plain template is used for normal rows, and
                                                    ' the total template for rows whose column 223
                                                    ' equals 1.
                                                    If Not IsTotalRow Then
                                                        Cont = ds.PatternWBS(i).SpecialTextFieldOfMinutesOfWBS(g)
                                                    Else
                                                        Cont = ds.PatternWBS(i).SpecialTextTotalFieldOfMinutesOfWBS(g)
                                                    End If

                                                    ' Each [Field] placeholder is replaced by the text
                                                    ' of the lot-line cell whose field name matches,
                                                    ' ignoring case and surrounding spaces. For "Total
                                                    ' [Price]", the brackets are at 7 and 13, "PRICE" is
                                                    ' looked up, and "[Price]" is replaced.
                                                    Dim Infinite As Integer = 0
                                                    Do While InStr(Cont, "[") <> 0
                                                        Dim openbracket As Integer = InStr(Cont, "[")
                                                        Dim closedbracket As Integer = InStr((openbracket + 1), Cont, "]")
                                                        ' Stops on "[]" and on an opening bracket with no
                                                        ' closing one, since InStr then returns 0.
                                                        If closedbracket <= openbracket + 1 Then Exit Do
                                                        Dim FieldContaining As String = UCase(Trim(Mid(Cont, openbracket + 1, closedbracket - openbracket - 1)))
                                                        For f As Integer = 0 To ds.PatternWBS(i).Fields.Count - 1
                                                            If UCase(Trim(ds.PatternWBS(i).Fields(f))) = FieldContaining Then
                                                                Dim ContAtIndex = GetWholeTextInCell(PatternRowModel.Cells(f))
                                                                Cont = Cont.Replace(Mid(Cont, openbracket, (closedbracket - openbracket + 1)), ContAtIndex)
                                                                Exit For
                                                            End If
                                                        Next
                                                        ' A name with no matching field leaves its
                                                        ' placeholder in place and is found again. The
                                                        ' counter caps the loop at 10,001 passes.
                                                        Infinite += 1
                                                        If Infinite > 10000 Then Exit Do
                                                    Loop
                                                    Dim par = ClGemBoxInAPI.PlaceTextInCell(RowWithMinutes.Cells(g), Cont, document)
                                                    RowWithMinutes.Cells(g).Blocks.Insert(0, par)
                                                    Do While RowWithMinutes.Cells(g).Blocks.Count > 1
                                                        RowWithMinutes.Cells(g).Blocks.RemoveAt(1)
                                                    Loop
                                                End If
                                            Next
                                            contRowInWord += 1

                                            ' The finished summary row follows the minutes block,
                                            ' placed before the total row when there is one.
                                            If Not ds.PatternWBS(i).HasTotalLine Then
                                                WBSTableModel.Rows.Add(RowWithMinutes)
                                            Else
                                                WBSTableModel.Rows.Insert(WBSTableModel.Rows.Count - 1, RowWithMinutes)
                                            End If
                                        End If

                                    End If
                                End If
                            End If
                        End If

                        If CurrentLvl <> ds.PatternWBS(i).IndentationLevel + 1 Then
                            If WBSEndAtRow > 0 Then
                                MinDeclinableLvl(CurrentLvl - 1) = WBSEndAtRow
                            End If
                        End If
                        PreviousDeclaredLvl = CurrentLvl
                    End If
                Next
                ' Final pass emits every closing row still pending, deepest first, after the scan
                ' ends.
                Dim InsertedBlankLineAfterMinimum As Boolean = False
                For jj As Integer = 7 To 0 Step -1
                    If MinDeclinableLvl(jj) > 0 Then
                        ' Slot 0 (level 1) is emitted only as a total: with no total line it is
                        ' dropped. As it is the last slot visited, the loop ends there.
                        If jj = 0 And Not ds.PatternWBS(i).HasTotalLine Then Exit For
                        If jj = 0 Then
                            If ds.PatternWBS(i).HasTotalLine Then
                                '' insertion de la déclinaison du total partiel et de son intro
                                Dim RowToPlace As GemBox.Document.Tables.TableRow = Nothing
                                ' The level-1 closing row is built from a copy of the template's
                                ' total row with the total flag set. It is appended, and then the
                                ' original total row, now second to last, is removed.
                                RowToPlace = WBSTableModel.Rows.Item(WBSTableModel.Rows.Count - 1).Clone(True)
                                PopulateWBSRow(RowToPlace, MinDeclinableLvl(jj), i, 0, 0, False, True, Nothing, Nothing, Nothing)
                                WBSTableModel.Rows.Add(RowToPlace)
                                If WBSTableModel.Rows.Count > 1 Then
                                    WBSTableModel.Rows.RemoveAt(WBSTableModel.Rows.Count - 2)
                                End If
                            End If
                        Else
                            Dim RowToPlace As GemBox.Document.Tables.TableRow = Nothing
                            If ds.PatternWBS(i).HasHeader Then
                                RowToPlace = WBSTableModel.Rows.Item(1).Clone(True)
                            Else
                                RowToPlace = WBSTableModel.Rows.Item(0).Clone(True)
                            End If
                            PopulateWBSRow(RowToPlace, MinDeclinableLvl(jj), i, 0, 0, False, CBool(IIf(jj = 0, True, False)), Nothing, Nothing, Nothing)

                            If Not ds.PatternWBS(i).HasTotalLine Then
                                WBSTableModel.Rows.Add(RowToPlace)
                            Else
                                WBSTableModel.Rows.Insert(WBSTableModel.Rows.Count - 1, RowToPlace)
                            End If
                        End If
                        MinDeclinableLvl(jj) = 0
                        InsertedBlankLineAfterMinimum = True
                    End If
                Next
                ' One blank spacer row follows the closing rows, but only if at least one was
                ' emitted.
                If InsertedBlankLineAfterMinimum Then
                    InsertABlankRow(WBSTableModel, i)
                    contRowInWord += 1
                End If

                ' Removes the WBS pattern template row, which sits right after the header or first
                ' when there is no header.
                If Not ds.PatternWBS(i).HasHeader Then
                    If WBSTableModel.Rows.Count > 1 Then
                        WBSTableModel.Rows.RemoveAt(0)
                    End If
                Else
                    If WBSTableModel.Rows.Count > 1 Then
                        WBSTableModel.Rows.RemoveAt(1)
                    End If
                End If
                ' Once the pattern row is gone, the minutes template row has moved into the same
                ' position, so the same index removes it.
                If ds.PatternWBS(i).ContainsMinutes Then

                    If Not ds.PatternWBS(i).HasHeader Then
                        If WBSTableModel.Rows.Count > 1 Then
                            WBSTableModel.Rows.RemoveAt(0)
                        End If
                    Else
                        If WBSTableModel.Rows.Count > 1 Then
                            WBSTableModel.Rows.RemoveAt(1)
                        End If
                    End If

                End If

                ' Only a real header row is marked to repeat on each page; otherwise row 0 is
                ' explicitly cleared.
                If ds.PatternWBS(i).RepeatHeaderRow And ds.PatternWBS(i).HasHeader Then
                    'Set row 1 that contains header text to repeat as header on every page.
                    WBSTableModel.Rows(0).RowFormat.RepeatOnEachPage = True
                Else
                    'No rows will repeat as header on every page.
                    WBSTableModel.Rows(0).RowFormat.RepeatOnEachPage = False
                End If

                ' Borders are set to None cell by cell for the chosen scope. The HasHeader and
                ' HasTotalLine flags let SetBordersDefinedAtCellLevel treat those rows apart.
                Select Case ds.PatternWBS(i).RemoveBorders
                    Case RemoveBorders.All
                        SetBordersDefinedAtCellLevel(WBSTableModel, MultipleBorderTypes.All, GemBox.Document.BorderStyle.None, GemBox.Document.Color.Black, 1, ds.PatternWBS(i).HasHeader, ds.PatternWBS(i).HasTotalLine)
                    Case RemoveBorders.InsideBoth
                        SetBordersDefinedAtCellLevel(WBSTableModel, MultipleBorderTypes.InsideHorizontal, GemBox.Document.BorderStyle.None, GemBox.Document.Color.Black, 1, ds.PatternWBS(i).HasHeader, ds.PatternWBS(i).HasTotalLine)
                        SetBordersDefinedAtCellLevel(WBSTableModel, MultipleBorderTypes.InsideVertical, GemBox.Document.BorderStyle.None, GemBox.Document.Color.Black, 1, ds.PatternWBS(i).HasHeader, ds.PatternWBS(i).HasTotalLine)
                    Case RemoveBorders.InsideHorizontal
                        SetBordersDefinedAtCellLevel(WBSTableModel, MultipleBorderTypes.InsideHorizontal, GemBox.Document.BorderStyle.None, GemBox.Document.Color.Black, 1, ds.PatternWBS(i).HasHeader, ds.PatternWBS(i).HasTotalLine)
                    Case RemoveBorders.InsideVertical
                        SetBordersDefinedAtCellLevel(WBSTableModel, MultipleBorderTypes.InsideVertical, GemBox.Document.BorderStyle.None, GemBox.Document.Color.Black, 1, ds.PatternWBS(i).HasHeader, ds.PatternWBS(i).HasTotalLine)
                    Case RemoveBorders.None
                End Select
                ' Rows whose cells all contain no text get the configured height with the Exactly
                ' rule. Any row with text, including the header and total rows, keeps its height.
                If ds.PatternWBS(i).ForceAllBlankRowsToHeight > 0 And CInt(ds.PatternWBS(i).HasHeader) <= 100 Then
                    For Each row In WBSTableModel.Rows
                        Dim isempty As Boolean = False
                        For Each cell In row.Cells
                            If GetWholeTextInCell(cell) <> "" Then
                                isempty = True
                                Exit For
                            End If
                        Next
                        If Not isempty Then
                            Dim rowheight As New GemBox.Document.Tables.TableRowHeight(ds.PatternWBS(i).ForceAllBlankRowsToHeight, GemBox.Document.Tables.TableRowHeightRule.Exactly)
                            row.RowFormat.Height = rowheight
                        End If
                    Next
                End If
                ' Keeps only body rows that have a cell containing a paragraph made of a single
                ' run equal to the document marker. That marker paragraph is removed, and every
                ' other body row is deleted. The walk goes from the last row to the first so that
                ' removals don't shift rows still to be checked.
                If ds.PatternWBS(i).IncludeOnlyDocuments Then
                    Dim firstrowindex As Integer = 1
                    If Not ds.PatternWBS(i).HasHeader Then firstrowindex = 0
                    ' The header row and the total row are outside the filtered range and are
                    ' always kept.
                    Dim lastrowindex As Integer = WBSTableModel.Rows.Count - 1
                    If ds.PatternWBS(i).HasTotalLine Then lastrowindex = WBSTableModel.Rows.Count - 2
                    Dim rowdoesnotincludesdocument As Boolean = False
                    For rowndx As Integer = lastrowindex To firstrowindex Step -1
                        rowdoesnotincludesdocument = False
                        Dim trow As TableRow = WBSTableModel.Rows(rowndx)
                        For Each tCell As TableCell In trow.Cells
                            If tCell.Blocks.Count > 0 Then
                                For blndx As Integer = 0 To tCell.Blocks.Count - 1
                                    If tCell.Blocks(blndx).ElementType = ElementType.Paragraph Then
                                        Dim bpar As Paragraph = CType(tCell.Blocks(blndx), Paragraph)
                                        If bpar.Inlines.Count = 1 Then
                                            If bpar.Inlines(0).ElementType = ElementType.Run Then
                                                If CType(bpar.Inlines(0), Run).Text = "#{Marker_Means_Insert_Only_Documents}#" Then
                                                    tCell.Blocks.RemoveAt(blndx)
                                                    rowdoesnotincludesdocument = True
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                                If rowdoesnotincludesdocument Then Exit For
                            End If
                        Next
                        If Not rowdoesnotincludesdocument Then
                            WBSTableModel.Rows.RemoveAt(rowndx)
                        End If
                    Next

                End If

                ' The table is inserted unless the pattern is an Options table in which no Options
                ' line was placed.
                If Not (Not displayedInfoMsg And ds.PatternWBS(i).Area = AreaOfWBS.Options) Then
                    Dim numberofblockstoinsert As Integer = 0
                    ' Blocks are inserted after the bookmark paragraph. With index 5 and both
                    ' spacers on, they land at 6, 7 and 8, and removing index 5 afterwards moves
                    ' them to 5, 6 and 7. Each spacer copies the bookmark paragraph's format.
                    If ds.AddCRBeforeTable Then
                        numberofblockstoinsert += 1
                        Dim parBeforeTable As New Paragraph(document)
                        parBeforeTable.ParagraphFormat = objPar.ParagraphFormat.Clone()
                        objSect.Blocks.Insert(index + numberofblockstoinsert, parBeforeTable)
                    End If
                    numberofblockstoinsert += 1

                    objSect.Blocks.Insert(index + numberofblockstoinsert, WBSTableModel)
                    If ds.AddCRAfterTable Then
                        numberofblockstoinsert += 1
                        Dim parAfterTable As New Paragraph(document)
                        parAfterTable.ParagraphFormat = objPar.ParagraphFormat.Clone()
                        objSect.Blocks.Insert(index + numberofblockstoinsert, parAfterTable)
                    End If

                End If
                ' The bookmark paragraph is always removed, including when the Options table is
                ' not inserted.
                objSect.Blocks.RemoveAt(index)
            Else
                ' A bookmark that isn't found ends the whole call with its trimmed name, whatever
                ' IgnoreMissingBookmark says.
                Return String.Format(My.Resources.Resources.BookmarkOfWBSNotFound, Trim(ds.PatternWBS(i).BookmarkName))
            End If
        Next
        ' Every pattern was either placed or skipped through IgnoreMissingBookmark.
        Return ""
    End Function


#End Region
End Class
End Namespace
