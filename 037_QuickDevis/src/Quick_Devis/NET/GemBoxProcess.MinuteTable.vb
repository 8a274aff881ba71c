' Fills a GemBox Word table with one task's minute data, for either the minutes pattern or one WBS
' pattern. For each data row it clones a model row of the table, fills the clone and inserts it at
' a moving insertion index. Before filling, it may rescale the rows' selling prices so that their
' sum matches a total read from the task's row in a SpreadsheetGear worksheet. For a WBS pattern
' with a sort key, it orders the rows through a DataTable view and can frame each group with a
' bold header row and a family total row. Documents or pictures named by a row, or stored in the
' row's EmbeddedWord blob, go into merged rows; an error row appears when they cannot be read. At
' the end it settles the template rows, header repetition and borders.
Imports System.IO
Imports Quick_Devis.NET.clGlobal
Imports GemBox.Document
Imports GemBox.Document.Tables
Imports Ixdaza.CommonApi
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

Namespace Quick_Devis.NET
Partial Class GemBoxProcess
    ''' <summary>
    ''' Fields maps a field name to a dictionary from row index to value, and rows
    ''' RowInMinutesToStartWith to NbRows - 1 are written. Fields is changed in place by the price
    ''' rescaling and a possible added key, so the caller sees those changes. Returns 0 when every
    ''' row was handled. Returns the row index where the fill stopped when documents are handed back
    ''' through TableOfStayInPlace. Returns -1 for a minutes table with no total line and no treated
    ''' row other than row 0.
    ''' </summary>
    Private Function PopulateTableFromMinute(ByVal MinuteTable As Table, ByVal IdentifierToTask As String, ByVal RowInMinutesToStartWith As Integer, ByVal Fields As Dictionary(Of String, Dictionary(Of Integer, Object)), ByVal NbRows As Integer, ByVal ToPopulateAWBS As Boolean, ByVal IndexOfWBSInPattern As Integer, ByVal FactorOnSellingPriceColumns As Double, ByRef TableOfStayInPlace() As String) As Integer

        ' Stays 0 unless the loop stops early to pass documents back to the caller; it then holds
        ' the minute row index where it stopped, and it is the return value.
        Dim tw As Integer = 0
        Dim RowInMinutesPart As Integer = 0
        ' Set only when a WBS sort key produced GroupedStructOrder and GroupedStructKey; from then
        ' on, loop positions are translated to original row indexes through those arrays.
        Dim sortedRangesFound As Boolean = False

        ' This object will contain data from the workbook with sorting (for family total add ons)
        Dim wbsTotalLineFoundInMinute As Int16 = 0
        Dim sheetWithAnalysis As SpreadsheetGear.IWorksheet
        ' Worksheet at index 1 of the workbook shown in wbViewBoQ; all the price recovery below
        ' reads from it.
        sheetWithAnalysis = Me.frmEstimate.wbViewBoQ.ActiveWorkbook.Worksheets(1)
        Dim foundr As SpreadsheetGear.IRange
        With sheetWithAnalysis
            ' Searches column 0, from row index 12 down, for a cell whose whole value equals
            ' IdentifierToTask; the final False turns off case matching. foundr stays Nothing when
            ' the task is not listed, and the price revision is then skipped.
            foundr = .Range(12, 0, .UsedRange.RowCount - 1, 0).Find(IdentifierToTask, Nothing, SpreadsheetGear.FindLookIn.Values, SpreadsheetGear.LookAt.Whole, SpreadsheetGear.SearchOrder.ByRows, SpreadsheetGear.SearchDirection.Next, False)
        End With

        Dim foundrow As Integer = 0
        Dim totalRowFound As Boolean = False

        Dim isLineSellingTotalPriceDefined As Boolean = False
        Dim isLineSellingPricePerUnitDefined As Boolean = False

        ' Check if we should replace the total selling price of the main task after addition of the missing freewords
        Dim needToRevisePriceForAnalysis As Boolean = False
        Dim GlobalPriceBeforeInclusionOfMints As Boolean = False
        Dim GlobalPricePerUnitBeforeInclusionOfMints As Boolean = False
        ' Both flags record which selling-price fields the minute data carries; either one enables
        ' the price revision below.
        If Fields.ContainsKey("LineSellingTotalPrice") Then
            ' New management of status and selling price in gemBox minutes. We should keep what we have
            GlobalPriceBeforeInclusionOfMints = True
            isLineSellingTotalPriceDefined = True
        End If
        If Fields.ContainsKey("LineSellingPricePerUnit") Then
            GlobalPricePerUnitBeforeInclusionOfMints = True
            isLineSellingPricePerUnitDefined = True
        End If

        ' Target total for the rows, filled only when the revision conditions below all hold; it
        ' also feeds row 0 of the total-price field.
        Dim TotalPriceRecoveredFromMinutesForReviion As Double = 0
        If isLineSellingTotalPriceDefined Or isLineSellingPricePerUnitDefined Then
            ' When only the per-unit price is present, the total-price key is added and mapped to
            ' Nothing, so the key exists. isLineSellingTotalPriceDefined stays False, so the
            ' summing loop further down does not read it.
            If GlobalPricePerUnitBeforeInclusionOfMints And Not GlobalPriceBeforeInclusionOfMints Then
                ' Here we should apply a correction.
                If Not Fields.ContainsKey("LineSellingTotalPrice") Then
                    Fields.Add("LineSellingTotalPrice", Nothing)
                End If
            End If
            If (Not foundr Is Nothing) Then
                foundrow = foundr.Row
                ' The revision goes on only if the task's value at column index 9 is a positive
                ' number; otherwise needToRevisePriceForAnalysis stays False and prices are
                ' written as given.
                If Not sheetWithAnalysis.Cells(foundrow, 9) Is Nothing Then
                    If IsNumeric(sheetWithAnalysis.Cells(foundrow, 9).Value) Then
                        If sheetWithAnalysis.Cells(foundrow, 9).Value > 0 Then
                            ' Ok, we can proceed on revising price
                            ' first we should find the column for the missing free words.
                            Dim LargerTableausColumnPos As Integer = -1
                            Dim SmallerTableauColumnPos As Integer = -1
                            ' Scans header row index 7, from column 27 to the last used column,
                            ' for the two price columns by their upper-cased text; if a name
                            ' repeats, the rightmost match wins. Both columns must be found for
                            ' the revision to proceed.
                            For i As Int32 = 27 To sheetWithAnalysis.UsedRange.ColumnCount - 1
                                If sheetWithAnalysis.Cells(7, i).Text.ToUpper = "WBS_SELLINGPRICEBEFORECOEFFTOTAL" Then
                                    LargerTableausColumnPos = i
                                End If
                                If sheetWithAnalysis.Cells(7, i).Text.ToUpper = "WBS_SELLINGPRICEBEFORECOEFFPERUNIT" Then
                                    SmallerTableauColumnPos = i
                                End If
                            Next
                            If LargerTableausColumnPos >= 0 And SmallerTableauColumnPos >= 0 Then
                                If Not sheetWithAnalysis.Cells(foundrow, LargerTableausColumnPos) Is Nothing Then
                                    If IsNumeric(sheetWithAnalysis.Cells(foundrow, LargerTableausColumnPos).Value) Then
                                        ' OK, here we can recover the price to correct
                                        Dim UnitPriceCalculationWasDoneWithQuantity As Boolean = False
                                        ' A positive number at column index 3 of the task row
                                        ' selects the total-before-coefficient column as the
                                        ' target; a missing, non-numeric or zero value selects the
                                        ' per-unit column instead.
                                        If Not sheetWithAnalysis.Cells(foundrow, 3) Is Nothing Then
                                            If IsNumeric(sheetWithAnalysis.Cells(foundrow, 3).Value) Then
                                                If sheetWithAnalysis.Cells(foundrow, 3).Value > 0 Then
                                                    UnitPriceCalculationWasDoneWithQuantity = True
                                                End If
                                            End If
                                        End If
                                        If UnitPriceCalculationWasDoneWithQuantity Then
                                            TotalPriceRecoveredFromMinutesForReviion = sheetWithAnalysis.Cells(foundrow, LargerTableausColumnPos).Value
                                        Else
                                            TotalPriceRecoveredFromMinutesForReviion = sheetWithAnalysis.Cells(foundrow, SmallerTableauColumnPos).Value
                                        End If
                                        needToRevisePriceForAnalysis = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Work table for the WBS sort. RowNumber keeps the original minute row index and
        ' FieldToSortWith the group key; one string column per extra sort field follows, in
        ' SortFields order.
        Dim Result As New DataTable
        Result.Columns.Add("RowNumber", GetType(Integer))
        Result.Columns.Add("FieldToSortWith", GetType(String))
        Dim sortEx As String = ""

        If ToPopulateAWBS Then
            If ds.PatternWBS(IndexOfWBSInPattern).SortFields <> "" Then
                ' SortFields is a plus-separated list; for example, 'Family + Code' gives sortEx
                ' 'Family, Code' and adds the columns Family and Code, while blank parts are
                ' skipped.
                Dim splitted() As String = Split(ds.PatternWBS(IndexOfWBSInPattern).SortFields, "+")
                If splitted.Length > 0 Then
                    For ij As Integer = 0 To splitted.Length - 1
                        If Trim(splitted(ij)) <> "" Then
                            If sortEx <> "" Then
                                sortEx = sortEx & ", "
                            End If
                            sortEx = sortEx & Trim(splitted(ij))
                            Result.Columns.Add(Trim(splitted(ij)), GetType(String))
                        End If
                    Next
                End If
            End If
        End If
        ' In DataView sort syntax the direction word binds only to the last listed field, so
        ' 'Family, Code DESC' sorts Code descending and leaves Family at the default ascending
        ' order.
        If sortEx <> "" Then
            If Not ds.PatternWBS(IndexOfWBSInPattern).SortFieldsDescending Then
                sortEx = sortEx & " ASC"
            Else
                sortEx = sortEx & " DESC"
            End If
        End If
        Dim GroupedStructOrder() As Integer = Nothing
        Dim GroupedStructKey() As String = Nothing

        ' Another sort, called sort for WBS
        If ((ds.IncludeMinutes <> 0) Or (ToPopulateAWBS)) Then
            Dim BeginRowInMinutesToAdd As Integer = 0

            Dim ModelRowInWord As Integer = 0
            ' For minutes, the model row is the first row after the optional header and new rows
            ' go just below it. With a header, that means model row 1 and insertion from 2;
            ' without one, 0 and 1. The model row is removed at the end.
            If Not ToPopulateAWBS Then
                If ds.PatternMinutes.HasHeader Then
                    ModelRowInWord = 1
                    BeginRowInMinutesToAdd = 2
                Else
                    ModelRowInWord = 0
                    BeginRowInMinutesToAdd = 1
                End If
            Else
                If ds.PatternWBS(IndexOfWBSInPattern).HasHeader Then
                    ModelRowInWord = 1
                Else
                    ModelRowInWord = 0
                End If
                ' For a WBS, insertion starts above the last template row, or above the last two
                ' when the pattern has a total line, so added rows land before the closing rows.
                ' For example, in a 5-row table with a total line, rows go in from index 3.
                If ds.PatternWBS(IndexOfWBSInPattern).HasTotalLine Then
                    BeginRowInMinutesToAdd = CType(MinuteTable.Rows.Count - 2, Integer)
                Else
                    BeginRowInMinutesToAdd = CType(MinuteTable.Rows.Count - 1, Integer)
                End If

                ' A sort key switches to grouped order: one work-table row per minute row, holding
                ' the key field's text and the extra sort fields.
                If ds.PatternWBS(IndexOfWBSInPattern).SortByKeyField <> "" Then

                    Dim valGroup As String = ""

                    Dim i As Integer
                    For i = RowInMinutesToStartWith To NbRows - 1
                        Dim MyRow As DataRow
                        MyRow = Result.NewRow()

                        ' An unknown key field gives every row an empty group key; the warning
                        ' shows once, guarded by WarningMessageSortKeyDisplayed.
                        If Not VarcolsMinutes.ContainsKey(ds.PatternWBS(IndexOfWBSInPattern).SortByKeyField) Then
                            If WarningMessageSortKeyDisplayed = False Then
                                MdlCommonQDV.MsgBox(My.Resources.Resources.TheSortingKey & " " & ds.PatternWBS(IndexOfWBSInPattern).SortByKeyField & " " & My.Resources.Resources.doesnotexistinWBStemplate & vbCrLf & vbCrLf & My.Resources.Resources.MnemonicsInWordDocs, MsgBoxStyle.Exclamation, "", 0)
                                WarningMessageSortKeyDisplayed = True
                            End If
                            valGroup = ""
                        Else
                            Dim VarColsWBS As New QDAPI.ColumnDefiner
                            VarColsWBS = VarcolsMinutes.Item(ds.PatternWBS(IndexOfWBSInPattern).SortByKeyField)

                            ' Only string-format key values become the group key; a Nothing value
                            ' gives an empty key.
                            If Fields.Item(ds.PatternWBS(IndexOfWBSInPattern).SortByKeyField).Item(i) Is Nothing Then
                                valGroup = ""
                            Else
                                Select Case VarColsWBS.FieldFormat
                                    Case FieldFormat.ffString, FieldFormat.ffStringRequired
                                        valGroup = Fields.Item(ds.PatternWBS(IndexOfWBSInPattern).SortByKeyField).Item(i).ToString
                                End Select
                            End If

                            If sortEx <> "" Then
                                Dim MySplittedFields() As String = Split(ds.PatternWBS(IndexOfWBSInPattern).SortFields, "+")

                                If MySplittedFields.Length > 0 Then
                                    ' Sort-field values start at column 2, after RowNumber and
                                    ' FieldToSortWith, in the same order the columns were added;
                                    ' Nothing values and non-string formats store an empty string.
                                    Dim curCol As Integer = 2
                                    Try
                                        For ij As Integer = 0 To MySplittedFields.Length - 1
                                            If Trim(MySplittedFields(ij)) <> "" Then
                                                If Fields.Item(Trim(MySplittedFields(ij))).Item(i) Is Nothing Then
                                                    MyRow(curCol) = ""
                                                    curCol = curCol + 1
                                                Else
                                                    Select Case VarcolsMinutes.Item(Trim(MySplittedFields(ij))).FieldFormat
                                                        Case FieldFormat.ffString, FieldFormat.ffStringRequired
                                                            MyRow(curCol) = Fields.Item(Trim(MySplittedFields(ij))).Item(i).ToString
                                                            curCol = curCol + 1
                                                        Case Else
                                                            MyRow(curCol) = ""
                                                            curCol = curCol + 1
                                                    End Select
                                                End If
                                            End If
                                        Next
                                    Catch ex As Exception
                                        ' A sort field absent from Fields or VarcolsMinutes throws
                                        ' on lookup. The row keeps whatever columns were filled
                                        ' before the throw, and the same one-time flag means
                                        ' neither warning shows again once either has been shown.
                                        If WarningMessageSortKeyDisplayed = False Then
                                            MdlCommonQDV.MsgBox(My.Resources.Resources.SomeSortFieldsMissing & " " & ds.PatternWBS(IndexOfWBSInPattern).SortFields, MsgBoxStyle.Exclamation, "", 0)
                                            WarningMessageSortKeyDisplayed = True
                                        End If
                                    End Try
                                End If
                            End If
                        End If

                        ' RowNumber and the group key are set after the sort fields, just before
                        ' the row is added to Result.
                        MyRow(0) = i
                        MyRow(1) = valGroup

                        Result.Rows.Add(MyRow)
                    Next

                    ' The group key always sorts first and ascending, so the rows of one family
                    ' become contiguous; the extra fields order the rows inside each family.
                    If sortEx <> "" Then
                        Result.DefaultView.Sort = "FieldToSortWith, " & sortEx
                    Else
                        Result.DefaultView.Sort = "FieldToSortWith"
                    End If

                    ' Translation arrays indexed by loop position minus RowInMinutesToStartWith.
                    ' Example: rows 1 to 3 with keys C, A, B give GroupedStructOrder 2, 3, 1 and
                    ' GroupedStructKey A, B, C.
                    ReDim GroupedStructOrder(Result.Rows.Count - 1)
                    ReDim GroupedStructKey(Result.Rows.Count - 1)

                    Dim Findex As Integer = 0
                    For Each drv As DataRowView In Result.DefaultView
                        Dim dr As DataRow = drv.Row
                        GroupedStructOrder(Findex) = dr("RowNumber")
                        GroupedStructKey(Findex) = dr("FieldToSortWith")
                        Findex = Findex + 1
                    Next

                    sortedRangesFound = True
                End If

            End If

            ' Let's find the wbs column we'll go for filtering
            Dim wbsColForFiltering As Integer = 0
            ' Family total labels go into the first column whose trimmed, upper-cased field name
            ' is DESCRIPTION or starts with DESCRIPTION_. Column 0 is used when none matches or
            ' when no sorted groups exist.
            If ds.PatternWBS(IndexOfWBSInPattern).ShowSortingTotals Then
                If sortedRangesFound Then
                    Dim i2 As Int32
                    For i2 = 0 To ds.PatternWBS(IndexOfWBSInPattern).FieldsOfMinutesOfWBS.Count - 1
                        If UCase(Trim(ds.PatternWBS(IndexOfWBSInPattern).FieldsOfMinutesOfWBS(i2))) = "DESCRIPTION" Then
                            wbsColForFiltering = i2
                            Exit For
                        Else
                            If wbsColForFiltering = 0 Then
                                If Left(UCase(Trim(ds.PatternWBS(IndexOfWBSInPattern).FieldsOfMinutesOfWBS(i2))), Len("DESCRIPTION_")) = "DESCRIPTION_" Then
                                    wbsColForFiltering = i2
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If
            End If

            ' Holds the last loop index reached; it is used only to detect a minutes table where
            ' no row other than row 0 was treated.
            Dim LastMinuteRowTreated As Integer = 0

            ' Sentinel start value, so the first row's key differs from it and opens the first
            ' group.
            Dim KeyRangeInGroup As String = "~#~"

            ' Family bookkeeping. NeedAFamilyDeclarationForTotal says a group is open, and
            ' MustAddAddition says a data row was inserted in it. NeedToRemoveUnwantedAdd and
            ' RowNumberFirstAdd locate the group's header row, so it can be removed if no data row
            ' follows. RowNumberPresentLine marks the first row after that header.
            Dim NeedAFamilyDeclarationForTotal As Boolean = False

            ' Flag if one familly was declared
            Dim MustAddAddition As Boolean = False

            Dim NeedToRemoveUnwantedAdd As Boolean = False
            Dim RowNumberFirstAdd As Integer = 0
            Dim RowNumberPresentLine As Int32 = 0

            Dim TotalsOfFaimilies() As Double
            ' One accumulator per table column index, from 0 to 100. The numeric cell texts of
            ' columns flagged in NeedATotalByFamily are added here and handed to
            ' InsertAFamilyTotal.
            ReDim TotalsOfFaimilies(100)
            Dim i3 As Int32
            For i3 = 0 To 100
                TotalsOfFaimilies(i3) = 0
            Next

            ' For the unit price: determination of the coefficient to apply (if any)
            Dim CoefficientToApplyToBeMatchingAtAnalysisLevel As Double = 1
            ' Sums the current row totals, then scales totals and unit prices by the target
            ' divided by that sum. Example: a target of 1000 and rows of 500 and 750 (sum 1250)
            ' give a coefficient of 0.8, so the rows become 400 and 600 and again sum to 1000.
            If needToRevisePriceForAnalysis Then
                Dim CummulatedTotalOfFoundRow As Double = 0
                If isLineSellingTotalPriceDefined Then
                    For MyI As Int32 = RowInMinutesToStartWith To NbRows - 1
                        Dim ColInfoForBoQElSellingTotalPrice As New QDAPI.ColumnDefiner
                        ColInfoForBoQElSellingTotalPrice = VarcolsMinutes.Item("LineSellingTotalPrice")
                        If Not Fields("LineSellingTotalPrice")(MyI) Is Nothing Then
                            CummulatedTotalOfFoundRow = CummulatedTotalOfFoundRow + Fields("LineSellingTotalPrice")(MyI)
                        End If
                    Next
                    ' Row 0 of the total-price field is overwritten with the target; the minutes
                    ' total line further down is populated from row 0, so it shows this figure.
                    Fields("LineSellingTotalPrice")(0) = TotalPriceRecoveredFromMinutesForReviion
                End If
                ' A zero sum, for example when all totals are Nothing, leaves the coefficient at 1
                ' and nothing is rescaled.
                If CummulatedTotalOfFoundRow <> 0 Then
                    ' If the minute total is 20% higher than the total of the WBS, then we should correct the unit price of minute to 80% of what it is. 
                    CoefficientToApplyToBeMatchingAtAnalysisLevel = TotalPriceRecoveredFromMinutesForReviion / CummulatedTotalOfFoundRow
                    ' A coefficient of exactly 1 skips the rewrite; per-unit prices are scaled
                    ' only when that field exists.
                    If CoefficientToApplyToBeMatchingAtAnalysisLevel <> 1 Then
                        For MyI As Int32 = RowInMinutesToStartWith To NbRows - 1
                            Dim ColInfoForBoQElSellingTotalPrice As New QDAPI.ColumnDefiner
                            ColInfoForBoQElSellingTotalPrice = VarcolsMinutes.Item("LineSellingTotalPrice")
                            If Not Fields("LineSellingTotalPrice")(MyI) Is Nothing Then
                                Fields("LineSellingTotalPrice")(MyI) = Fields("LineSellingTotalPrice")(MyI) * CoefficientToApplyToBeMatchingAtAnalysisLevel
                            End If
                            If isLineSellingPricePerUnitDefined Then
                                Dim ColInfoForBoQElSellingPricePerUnit As New QDAPI.ColumnDefiner
                                ColInfoForBoQElSellingPricePerUnit = VarcolsMinutes.Item("LineSellingPricePerUnit")
                                If Not Fields("LineSellingPricePerUnit")(MyI) Is Nothing Then
                                    Fields("LineSellingPricePerUnit")(MyI) = Fields("LineSellingPricePerUnit")(MyI) * CoefficientToApplyToBeMatchingAtAnalysisLevel
                                End If
                            End If
                        Next
                    End If
                End If
            End If


            ' Start the verification of the entries in the Minutes Table
            For MyI As Int32 = RowInMinutesToStartWith To NbRows - 1
                Dim MyNewRow As TableRow
                ' Each iteration starts from a deep clone of the model row, so the formatting
                ' carries over and the model stays untouched for later clones.
                MyNewRow = MinuteTable.Rows(ModelRowInWord).Clone(True)
                Dim MyStringTableOfStayInPlace() As String
                MyStringTableOfStayInPlace = Nothing

                If Not sortedRangesFound Then
                    ' Or does not short-circuit in VB, so PopulateMyMinuteRow always runs. The row
                    ' is inserted when that call returns False, or regardless of its result when
                    ' sorting totals are off.
                    If Not PopulateMyMinuteRow(MyNewRow, Fields, MyI, MinuteTable.Rows(ModelRowInWord), ToPopulateAWBS, IndexOfWBSInPattern, MyStringTableOfStayInPlace) = True _
                        Or Not ds.PatternWBS(IndexOfWBSInPattern).ShowSortingTotals Then ' Resultat = Non
                        MinuteTable.Rows.Insert(BeginRowInMinutesToAdd, MyNewRow)
                        BeginRowInMinutesToAdd = BeginRowInMinutesToAdd + 1
                        If ds.PatternWBS(IndexOfWBSInPattern).ShowSortingTotals Then
                            MustAddAddition = True
                        End If
                    End If
                Else
                    'Let's add the headers. First let's see if the grouping is at the right top level

                    If ds.PatternWBS(IndexOfWBSInPattern).ShowSortingTotals AndAlso Trim(GroupedStructKey(MyI - RowInMinutesToStartWith)) <> KeyRangeInGroup Then
                        ' On a key change, the previous group is closed first. If it has data
                        ' rows, a total row built by InsertAFamilyTotal goes in after them.
                        ' RemoveDoublonsIfNeeded then gets the range from the first row after the
                        ' header to the last data row. The data-row clone is reused as the total
                        ' row and then replaced by a fresh clone.
                        If NeedAFamilyDeclarationForTotal And MustAddAddition Then
                            ' First let's insert a total line for the last Family.
                            InsertAFamilyTotal(MyNewRow, wbsColForFiltering, KeyRangeInGroup, IndexOfWBSInPattern, TotalsOfFaimilies)
                            MinuteTable.Rows.Insert(BeginRowInMinutesToAdd, MyNewRow)
                            RemoveDoublonsIfNeeded(IndexOfWBSInPattern, MinuteTable, RowNumberPresentLine, BeginRowInMinutesToAdd - 1)
                            BeginRowInMinutesToAdd = BeginRowInMinutesToAdd + 1
                            MyNewRow = MinuteTable.Rows(ModelRowInWord).Clone(True)
                            NeedToRemoveUnwantedAdd = False
                            RowNumberFirstAdd = 0
                        ElseIf NeedAFamilyDeclarationForTotal And Not MustAddAddition And NeedToRemoveUnwantedAdd Then
                            If RowNumberFirstAdd > 0 Then
                                MinuteTable.Rows.RemoveAt(RowNumberFirstAdd)
                                BeginRowInMinutesToAdd = BeginRowInMinutesToAdd - 1
                            End If
                        End If
                        ' A blank key opens a group without a header row; only non-blank keys get
                        ' one.
                        KeyRangeInGroup = Trim(GroupedStructKey(MyI - RowInMinutesToStartWith))
                        If Trim(KeyRangeInGroup) <> "" Then
                            ' The header row spans the columns covered by NeedATotalByFamily.
                            ' Description-type columns receive the key text in bold, black,
                            ' single-underlined and left-aligned, and every other column is
                            ' emptied.
                            For i As Integer = 0 To ds.PatternWBS(IndexOfWBSInPattern).NeedATotalByFamily.Length - 1
                                Dim varwbs = Trim(UCase(ds.PatternWBS(IndexOfWBSInPattern).FieldsOfMinutesOfWBS(i)))
                                If (varwbs = "DESCRIPTION" Or Left(varwbs, Len("DESCRIPTION_")) = "DESCRIPTION_") Then

                                    Dim KeyParagraph As Paragraph = clGemBoxInAPI.PlaceTextInCell(MyNewRow.Cells(i), Trim(KeyRangeInGroup), document)

                                    For Each modifier As Run In KeyParagraph.GetChildElements(True, ElementType.Run)
                                        modifier.CharacterFormat.Bold = True
                                        modifier.CharacterFormat.FontColor = GemBox.Document.Color.Black
                                        modifier.CharacterFormat.UnderlineStyle = UnderlineType.Single
                                    Next

                                    KeyParagraph.ParagraphFormat.Alignment = GemBox.Document.HorizontalAlignment.Left
                                    ' The cell is emptied, the key paragraph is put first and any
                                    ' later block is dropped, so the cell ends up holding exactly
                                    ' that one paragraph.
                                    While MyNewRow.Cells(i).Blocks.Count > 0
                                        MyNewRow.Cells(i).Blocks.RemoveAt(0)
                                    End While
                                    MyNewRow.Cells(i).Blocks.Insert(0, KeyParagraph)
                                    While MyNewRow.Cells(i).Blocks.Count > 1
                                        MyNewRow.Cells(i).Blocks.RemoveAt(1)
                                    End While

                                    ' Records the header's index, which is the position it is
                                    ' about to be inserted at, for the removal case above.
                                    NeedToRemoveUnwantedAdd = True
                                    RowNumberFirstAdd = BeginRowInMinutesToAdd
                                    MustAddAddition = False
                                Else
                                    While MyNewRow.Cells(i).Blocks.Count > 0
                                        MyNewRow.Cells(i).Blocks.RemoveAt(0)
                                    End While
                                End If
                            Next
                            MinuteTable.Rows.Insert(BeginRowInMinutesToAdd, MyNewRow)
                            BeginRowInMinutesToAdd = BeginRowInMinutesToAdd + 1
                            MyNewRow = MinuteTable.Rows(ModelRowInWord).Clone(True)
                        End If
                        ' The data rows of the new group, and the range later passed to
                        ' RemoveDoublonsIfNeeded, begin at this position.
                        RowNumberPresentLine = BeginRowInMinutesToAdd
                        NeedAFamilyDeclarationForTotal = True
                        MustAddAddition = False
                    End If

                    ' In sorted mode the row is filled from the original minute index, not from
                    ' the loop position.
                    Dim miRes As Boolean = PopulateMyMinuteRow(MyNewRow, Fields, GroupedStructOrder(MyI - RowInMinutesToStartWith), MinuteTable.Rows(ModelRowInWord), ToPopulateAWBS, IndexOfWBSInPattern, MyStringTableOfStayInPlace)

                    ' We inserted only if all empty cells in any row of the minute.
                    Dim HaveToInsertBecauseOnlyEmptyCells As Boolean = True
                    ' A row whose cells all have empty text is dropped and adds nothing to the
                    ' family totals.
                    Dim CellCounter As Int32
                    For CellCounter = 0 To MyNewRow.Cells.Count - 1
                        If GetWholeTextInCell(MyNewRow.Cells(CellCounter)) <> "" Then
                            HaveToInsertBecauseOnlyEmptyCells = False
                            Exit For
                        End If
                    Next
                    If Not HaveToInsertBecauseOnlyEmptyCells Then
                        ' Here, we should see if we should add the minute to the totals
                        For CellCounter = 0 To ds.PatternWBS(IndexOfWBSInPattern).NeedATotalByFamily.Length - 1
                            If ds.PatternWBS(IndexOfWBSInPattern).NeedATotalByFamily(CellCounter) Then
                                ' let's try to get the data
                                Dim WBSFamilyCurrIErm As String = GetWholeTextInCell(MyNewRow.Cells(CellCounter))

                                ' Only cell texts that IsNumeric accepts are summed; for example,
                                ' '12.5' adds 12.5 to that column's accumulator, while plain text
                                ' is ignored.
                                If IsNumeric(WBSFamilyCurrIErm) Then
                                    TotalsOfFaimilies(CellCounter) += CDbl(WBSFamilyCurrIErm)
                                End If
                            End If
                        Next


                        ' The row is inserted only when PopulateMyMinuteRow returned False, as in
                        ' the unsorted path.
                        If Not miRes Then
                            MinuteTable.Rows.Insert(BeginRowInMinutesToAdd, MyNewRow)
                            BeginRowInMinutesToAdd = BeginRowInMinutesToAdd + 1
                            If ds.PatternWBS(IndexOfWBSInPattern).ShowSortingTotals Then
                                MustAddAddition = True
                            End If
                        End If
                    End If
                End If

                ' Paths handed back through the last argument of PopulateMyMinuteRow are files to
                ' place with this row.
                If Not IsNothing(MyStringTableOfStayInPlace) Then
                    Dim ToIncludeDocument As Boolean = False
                    ' Documents are placed only when the governing setting is Minutes or
                    ' WbsAndMinutes: the general setting for minutes, or the pattern's own setting
                    ' for a WBS.
                    If Not ToPopulateAWBS Then
                        If ds.IncudeDocuments = IncludeDocumentsValues.WbsAndMinutes Or ds.IncudeDocuments = IncludeDocumentsValues.Minutes Then
                            ToIncludeDocument = True
                        End If
                    Else
                        If ds.PatternWBS(IndexOfWBSInPattern).IncudeDocuments = IncludeDocumentsValues.WbsAndMinutes Or _
                            ds.PatternWBS(IndexOfWBSInPattern).IncudeDocuments = IncludeDocumentsValues.Minutes Then
                            ToIncludeDocument = True
                        End If
                    End If
                    If ToIncludeDocument Then
                        ' For a WBS, or when minutes keep documents in tables, each file becomes
                        ' its own merged row right after the current row; otherwise the paths go
                        ' back to the caller.
                        If ds.PatternMinutes.DocumentsStayInTables Or ToPopulateAWBS Then
                            Dim i As Int32
                            For i = 0 To UBound(MyStringTableOfStayInPlace)

                                Dim DocumentErrorMessage As String = ""
                                If File.Exists(MyStringTableOfStayInPlace(i)) Then
                                    Dim DocumentToManage As GemBox.Document.DocumentModel = Nothing
                                    Dim PicturetoManage As GemBox.Document.Picture = Nothing
                                    ' Only .docx files, matched case-insensitively, load as a
                                    ' GemBox document; any other extension goes through
                                    ' GetPictureFromFile. A load failure becomes an error message
                                    ' instead of an exception.
                                    If (Path.GetExtension(MyStringTableOfStayInPlace(i)).ToLower = ".docx") Then
                                        Try
                                            DocumentToManage = GemBox.Document.DocumentModel.Load(MyStringTableOfStayInPlace(i), GemBox.Document.LoadOptions.DocxDefault)
                                        Catch exgem As Exception
                                            DocumentErrorMessage = My.Resources.Resources.CannotReadDocumentError & " " & MyStringTableOfStayInPlace(i) & vbCrLf & vbCrLf & exgem.Message
                                        End Try
                                    Else
                                        Try
                                            PicturetoManage = GetPictureFromFile(MyStringTableOfStayInPlace(i))
                                        Catch exgem As Exception
                                            DocumentErrorMessage = My.Resources.Resources.CannotReadDocumentError & " " & MyStringTableOfStayInPlace(i) & vbCrLf & vbCrLf & exgem.Message
                                        End Try
                                    End If

                                    If DocumentErrorMessage = "" Then

                                        DocumentErrorMessage = clGemBoxInAPI.RemoveChar13and10and9(DocumentErrorMessage)

                                        ' This is the case of a document directly inserted into the minute table. We will find the cell that is horizontally merged and set the text inside.
                                        Dim ToIncludeInMiddleOfTable As Boolean = False
                                        Dim PositionInMiddleOfTable As Integer = 0
                                        ' GetProperlyMergedRow returns the row that will host the
                                        ' content. Through its last two arguments it also reports
                                        ' whether the content goes in the middle of the row; if
                                        ' so, PositionInMiddleOfTable - 1 is passed as the
                                        ' insertion position, else 0.
                                        Dim MergedCellRow As TableRow = GetProperlyMergedRow(ToPopulateAWBS, IndexOfWBSInPattern, MinuteTable, ToIncludeInMiddleOfTable, PositionInMiddleOfTable)

                                        ' Beginning of row
                                        If Not ToIncludeInMiddleOfTable Then
                                            InsertDocument(DocumentToManage, PicturetoManage, False, MergedCellRow, Nothing, 0, Nothing, _
                                               IdentifierToTask, MyI, "", "", 0, -1, If(ToPopulateAWBS, IndexOfWBSInPattern, -1))
                                        Else
                                            InsertDocument(DocumentToManage, PicturetoManage, False, MergedCellRow, Nothing, 0, Nothing, _
                                               IdentifierToTask, MyI, "", "", PositionInMiddleOfTable - 1, -1, If(ToPopulateAWBS, IndexOfWBSInPattern, -1))
                                        End If

                                        ' The merged row goes in at the insertion point and the
                                        ' point advances, which keeps each document right under
                                        ' the row that named it.
                                        MinuteTable.Rows.Insert(BeginRowInMinutesToAdd, MergedCellRow)
                                        BeginRowInMinutesToAdd = BeginRowInMinutesToAdd + 1

                                        DocumentToManage = Nothing
                                        PicturetoManage = Nothing
                                    End If
                                Else
                                    ' A missing file sets GlobalErrorWasMet and produces an error
                                    ' row, unless IgnoreAllMissingFiles is set; in that case an
                                    ' empty merged row goes in instead.
                                    If Not ds.IgnoreAllMissingFiles Then

                                        DocumentErrorMessage = My.Resources.Resources.CannotAccessInRowDoc & " " & MyStringTableOfStayInPlace(i)
                                        GlobalErrorWasMet = True
                                    Else
                                        Dim ToIncludeInMiddleOfTableA As Boolean = False
                                        Dim PositionInMiddleOfTableA As Integer = 0
                                        Dim ProperlyMergedRow As TableRow = GetProperlyMergedRow(ToPopulateAWBS, IndexOfWBSInPattern, MinuteTable, ToIncludeInMiddleOfTableA, PositionInMiddleOfTableA)

                                        MinuteTable.Rows.Insert(BeginRowInMinutesToAdd, ProperlyMergedRow)
                                        BeginRowInMinutesToAdd = BeginRowInMinutesToAdd + 1
                                    End If
                                End If

                                ' Here we will add the document to the word document
                                If Not DocumentErrorMessage = "" Then
                                    DocumentErrorMessage = clGemBoxInAPI.RemoveChar13and10and9(DocumentErrorMessage)
                                    ' The error text goes into a single cell whose ColumnSpan
                                    ' equals the column count of the table's last row, so it
                                    ' stretches across the table.
                                    Dim dm3 As New TableRow(document,
                                            New TableCell(document,
                                                          New Block() {
                                                               New Paragraph(document, DocumentErrorMessage)}) With {.ColumnSpan = GetColumnCountOfLastRow(MinuteTable)})
                                    MinuteTable.Rows.Insert(BeginRowInMinutesToAdd, dm3)
                                    BeginRowInMinutesToAdd = BeginRowInMinutesToAdd + 1
                                End If
                            Next
                        Else
                            ' Documents that do not stay in tables are returned through
                            ' TableOfStayInPlace. The loop ends at this row unless its
                            ' EmbeddedWord flag is x, and the stop index becomes the return value.
                            TableOfStayInPlace = MyStringTableOfStayInPlace
                            If Not Fields("EmbeddedWord")(MyI).ToString.ToLower = "x" Then
                                tw = MyI
                                Exit For
                            End If
                        End If
                    End If
                End If

                ' Verify if there are requests to include documents imbedded in the minutes
                Dim EmbeddedFieldRow As Integer = If(sortedRangesFound, GroupedStructOrder(MyI - RowInMinutesToStartWith), MyI)
                ' An EmbeddedWord value of x, compared case-insensitively, asks for the document
                ' stored with the row itself; in sorted mode the original row index is used.
                If (Fields("EmbeddedWord")(EmbeddedFieldRow).ToString.ToLower = "x") Then
                    Dim ToIncludeDocument As Boolean = False
                    If Not ToPopulateAWBS Then
                        If ds.IncudeDocuments = IncludeDocumentsValues.WbsAndMinutes Or _
                            ds.IncudeDocuments = IncludeDocumentsValues.Minutes Then
                            ToIncludeDocument = True
                        End If
                    Else

                        If ds.PatternWBS(IndexOfWBSInPattern).IncudeDocuments = IncludeDocumentsValues.WbsAndMinutes Or _
                            ds.PatternWBS(IndexOfWBSInPattern).IncudeDocuments = IncludeDocumentsValues.Minutes Then
                            ToIncludeDocument = True
                        End If
                    End If
                    If ToIncludeDocument Then
                        If ds.PatternMinutes.DocumentsStayInTables Or ToPopulateAWBS Then
                            ' The blob is fetched by the row's LineNumber value within the task
                            ' and written to a temporary path, which is deleted once the file has
                            ' been read.
                            Dim EmbeddedDocumentPath As String = Me.frmEstimate.MyAPI.GetQdvTempFileName("docx", "QDVtemp_", False)
                            Dim DocumentErrorMessage As String = ""

                            Dim NummerInTask As Int32 = Fields("LineNumber")(EmbeddedFieldRow)

                            Dim BlobRowType As QDAPI.Common.RowType = Nothing
                            Dim blob() As Byte = estimate.GetRowInfoBlob(IdentifierToTask, NummerInTask, "EmbeddedWord", BlobRowType)
                            ' An empty or missing blob writes nothing, so the file check below
                            ' decides what follows.
                            If Not blob Is Nothing AndAlso blob.Length > 0 Then
                                ' Two cases can occur. Either the document is a word one, either it is another one (pdf, excel...).In that case, pdf or picture
                                estimate.MyAPI.MyBlobManager.ByteArrayToFile(blob, EmbeddedDocumentPath)
                            End If

                            If File.Exists(EmbeddedDocumentPath) Then
                                Dim DocumentToManage As GemBox.Document.DocumentModel = Nothing
                                Dim PicturetoManage As GemBox.Document.Picture = Nothing
                                ' Same loading rule as for listed files: .docx loads as a
                                ' document, anything else as a picture.
                                If (Path.GetExtension(EmbeddedDocumentPath).ToLower = ".docx") Then
                                    Try
                                        DocumentToManage = GemBox.Document.DocumentModel.Load(EmbeddedDocumentPath, GemBox.Document.LoadOptions.DocxDefault)
                                    Catch ex As Exception
                                        DocumentErrorMessage = My.Resources.Resources.CannotReadDocumentError & " " & EmbeddedDocumentPath & vbCrLf & vbCrLf & ex.Message
                                    End Try
                                Else
                                    Try
                                        PicturetoManage = GetPictureFromFile(EmbeddedDocumentPath)
                                    Catch ex As Exception
                                        DocumentErrorMessage = My.Resources.Resources.CannotReadDocumentError & " " & EmbeddedDocumentPath & vbCrLf & vbCrLf & ex.Message
                                    End Try
                                End If

                                If DocumentErrorMessage = "" Then

                                    ' This is the case of a document directly inserted into the minute table. We will find the cell that is horizontally merged and set the text inside.
                                    Dim ToIncludeInMiddleOfTable As Boolean = False
                                    Dim PositionInMiddleOfTable As Integer = 0
                                    Dim MergedCellRow As TableRow = GetProperlyMergedRow(ToPopulateAWBS, IndexOfWBSInPattern, MinuteTable, ToIncludeInMiddleOfTable, PositionInMiddleOfTable)

                                    ' Beginning of row
                                    If Not ToIncludeInMiddleOfTable Then
                                        InsertDocument(DocumentToManage, PicturetoManage, False, MergedCellRow, Nothing, 0, Nothing, _
                                           IdentifierToTask, EmbeddedFieldRow, "", "", 0, -1, IndexOfWBSInPattern)
                                    Else
                                        InsertDocument(DocumentToManage, PicturetoManage, False, MergedCellRow, Nothing, 0, Nothing, _
                                           IdentifierToTask, EmbeddedFieldRow, "", "", PositionInMiddleOfTable - 1, -1, IndexOfWBSInPattern)
                                    End If

                                    MinuteTable.Rows.Insert(BeginRowInMinutesToAdd, MergedCellRow)
                                    BeginRowInMinutesToAdd = BeginRowInMinutesToAdd + 1

                                    DocumentToManage = Nothing
                                    PicturetoManage = Nothing
                                End If
                                ' Deletion runs after loading whether or not the load succeeded; a
                                ' failure message still becomes a row below.
                                File.Delete(EmbeddedDocumentPath)
                            Else
                                ' Without a readable file, an error row is added when missing
                                ' files are not ignored; otherwise an empty row spanning the table
                                ' is added.
                                If Not ds.IgnoreAllMissingFiles Then

                                    DocumentErrorMessage = My.Resources.Resources.CannotAccessInRowDoc & " " & EmbeddedDocumentPath
                                    GlobalErrorWasMet = True
                                ElseIf DocumentErrorMessage = "" Then
                                    Dim dm3 As New TableRow(document,
                                        New TableCell(document,
                                                      New Block() {
                                                           New Paragraph(document, "")}) With {.ColumnSpan = GetColumnCountOfLastRow(MinuteTable)})
                                    MinuteTable.Rows.Insert(BeginRowInMinutesToAdd, dm3)
                                    BeginRowInMinutesToAdd = BeginRowInMinutesToAdd + 1
                                End If

                            End If

                            ' Here we will add the document to the word document
                            If Not DocumentErrorMessage = "" Then

                                DocumentErrorMessage = clGemBoxInAPI.RemoveChar13and10and9(DocumentErrorMessage)
                                Dim dm3 As New TableRow(document,
                                    New TableCell(document,
                                                  New Block() {
                                                       New Paragraph(document, DocumentErrorMessage)}) With {.ColumnSpan = GetColumnCountOfLastRow(MinuteTable)})
                                MinuteTable.Rows.Insert(BeginRowInMinutesToAdd, dm3)
                                BeginRowInMinutesToAdd = BeginRowInMinutesToAdd + 1
                            End If
                        Else
                            ' Outside tables the embedded document is not inserted here; the loop
                            ' stops and the current row index is returned.
                            TableOfStayInPlace = MyStringTableOfStayInPlace
                            tw = MyI
                            Exit For
                        End If
                    End If
                End If

                ' a Famille a été inséré même si de nouveaux résultats devrait suivre !
                ' On va jusqu'au bout
                LastMinuteRowTreated = MyI
            Next

            ' After the last row, the open group is closed the same way as on a key change, except
            ' that here the dedupe range is handed over before the total row is inserted.
            If ds.PatternWBS(IndexOfWBSInPattern).ShowSortingTotals Then
                If sortedRangesFound Then
                    If NeedAFamilyDeclarationForTotal And MustAddAddition Then
                        ' First let's insert a total line for the last Family.
                        Dim MyNewRow As TableRow = MinuteTable.Rows(ModelRowInWord).Clone(True)
                        InsertAFamilyTotal(MyNewRow, wbsColForFiltering, KeyRangeInGroup, IndexOfWBSInPattern, TotalsOfFaimilies)
                        RemoveDoublonsIfNeeded(IndexOfWBSInPattern, MinuteTable, RowNumberPresentLine, BeginRowInMinutesToAdd - 1)
                        MinuteTable.Rows.Insert(BeginRowInMinutesToAdd, MyNewRow)
                    ElseIf NeedAFamilyDeclarationForTotal And Not MustAddAddition And NeedToRemoveUnwantedAdd Then
                        If RowNumberFirstAdd > 0 Then
                            MinuteTable.Rows.RemoveAt(RowNumberFirstAdd)
                        End If
                    End If
                End If
            End If

            'Recording the document in the word doc tat should stay in the table
            If Not ToPopulateAWBS Then

                ' A tw of 0 means the loop was not stopped for documents; only then is the total
                ' line handled.
                If tw = 0 Then
                    If ds.PatternMinutes.HasTotalLine Then
                        If LastMinuteRowTreated = 0 Then LastMinuteRowTreated = RowInMinutesToStartWith - 1
                        ' The last table row is the total template. A clone is filled from row 0
                        ' of Fields and inserted after the data when PopulateMyMinuteRow returns
                        ' False; the template itself is then removed.
                        Dim totalrow As TableRow = MinuteTable.Rows(MinuteTable.Rows.Count - 1).Clone(True)

                        ' First let's try to add the dataRows.
                        If Not PopulateMyMinuteRow(totalrow, Fields, 0, MinuteTable.Rows(MinuteTable.Rows.Count - 1), False, 0, Nothing) Then
                            MinuteTable.Rows.Insert(BeginRowInMinutesToAdd, totalrow)
                        End If

                        MinuteTable.Rows.RemoveAt(MinuteTable.Rows.Count - 1)
                    Else
                        If LastMinuteRowTreated = 0 Then
                            ' With no total line and LastMinuteRowTreated still 0, -1 is returned
                            ' and the model row is left in the table. LastMinuteRowTreated holds
                            ' the last loop index, so it is also 0 when row 0 was the only row
                            ' treated.
                            Return -1
                        End If
                    End If
                End If
                ' The model row is dropped only after all clones were made, so row 0 is the header
                ' when the pattern has one.
                MinuteTable.Rows.RemoveAt(ModelRowInWord)
                If ds.PatternMinutes.RepeatHeaderRow And ds.PatternMinutes.HasHeader Then
                    MinuteTable.Rows(0).RowFormat.RepeatOnEachPage = True
                Else
                    MinuteTable.Rows(0).RowFormat.RepeatOnEachPage = False
                End If

                ' verify if there is a border to remove the table
                Select Case ds.PatternMinutes.RemoveBorders
                    ' Border removal goes through SetBordersDefinedAtCellLevel with style None.
                    ' InsideBoth clears horizontal and vertical inside borders with two calls, and
                    ' None changes nothing.
                    Case RemoveBorders.None

                    Case RemoveBorders.All
                        SetBordersDefinedAtCellLevel(MinuteTable, GemBox.Document.MultipleBorderTypes.All,
                            GemBox.Document.BorderStyle.None, GemBox.Document.Color.Black, 1, ds.PatternMinutes.HasHeader, ds.PatternMinutes.HasTotalLine)

                    Case RemoveBorders.InsideBoth
                        SetBordersDefinedAtCellLevel(MinuteTable, GemBox.Document.MultipleBorderTypes.InsideHorizontal,
                            GemBox.Document.BorderStyle.None, GemBox.Document.Color.Black, 1, ds.PatternMinutes.HasHeader, ds.PatternMinutes.HasTotalLine)
                        SetBordersDefinedAtCellLevel(MinuteTable, GemBox.Document.MultipleBorderTypes.InsideVertical,
                            GemBox.Document.BorderStyle.None, GemBox.Document.Color.Black, 1, ds.PatternMinutes.HasHeader, ds.PatternMinutes.HasTotalLine)

                    Case RemoveBorders.InsideHorizontal
                        SetBordersDefinedAtCellLevel(MinuteTable, GemBox.Document.MultipleBorderTypes.InsideHorizontal,
                            GemBox.Document.BorderStyle.None, GemBox.Document.Color.Black, 1, ds.PatternMinutes.HasHeader, ds.PatternMinutes.HasTotalLine)

                    Case RemoveBorders.InsideVertical
                        SetBordersDefinedAtCellLevel(MinuteTable, GemBox.Document.MultipleBorderTypes.InsideVertical,
                            GemBox.Document.BorderStyle.None, GemBox.Document.Color.Black, 1, ds.PatternMinutes.HasHeader, ds.PatternMinutes.HasTotalLine)

                End Select
            Else
                ' For a WBS the model row stays. With MergeDoubloons, every row whose first cell
                ' has exactly this background colour is removed, scanning from the bottom so that
                ' removals do not shift rows still to be checked.
                If ds.PatternWBS(IndexOfWBSInPattern).MergeDoubloons Then
                    ' We should first remove any doubloons
                    For rowCounter2 As Int32 = MinuteTable.Rows.Count - 1 To 0 Step -1
                        If MinuteTable.Rows(rowCounter2).Cells(0).CellFormat.BackgroundColor = New GemBox.Document.Color(10, 20, 30) Then
                            MinuteTable.Rows.RemoveAt(rowCounter2)
                        End If
                    Next
                End If
            End If
        End If

        Return tw
    End Function
End Class
End Namespace
