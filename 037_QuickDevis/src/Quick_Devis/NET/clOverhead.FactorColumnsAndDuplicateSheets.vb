' Maintains the factor (coefficient) columns of MATERIAL and WORKFORCE overhead sheets, and keeps
' one copy of an overhead sheet per breakdown item. GetFactorColumns finds the
' FACTOR0/FACTOR1/FACTOR2 marker columns three rows below the last row. PaintCoefficientsColumns,
' CleanFactorsInAllSheets and RestoreFactorsToAllSheets use those columns to colour, reset or
' refill factor cells from the hidden columns IF, IG, IH and II, following the mode in cell O3 of
' the summary sheet. DuplicateSheets and RemoveDuplicateSheets tag copies through cells IV4 to
' IV6, and InsertColumnswithbreakdown1 writes breakdown headers into new or reused columns. Sheets
' are unprotected with an empty password around each edit and protected again afterwards.
Imports System.Threading
Imports System.Drawing
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Charting
Imports SpreadsheetGear.Windows.Forms
Imports Microsoft.Office.Interop
Imports Ixdaza.Macro
Imports QDV_VsConnector
Imports Ixdaza.EditorConnector
Imports LorsaTro.Common
Imports LorsaTro.ManagementBridge
Imports LorsaTro.Data
Imports qdvu = QDVUserAPI
Imports qdv = LorsaTroAPI
Imports qdvuv = LorsaTroAPI.QDVGlobalVariables
Namespace Quick_Devis.NET
Partial Public Class clOverhead

    ''' <summary>
    ''' Paints the coefficients of resource columns in user input "ABSOLUTE" or "RELATIVE" mode.  
    ''' User input coefficients remain hard encoded so they are not filled with this method
    ''' </summary>
    Private Sub PaintCoefficientsColumns(ByVal Sheet As IWorksheet, ByVal NbRows As Integer, ByVal FromRow As Integer, ByVal ToRow As Integer)

        ' Recalculates before any cell is read, so the mode texts and the IK1 and O3 values
        ' reflect the current inputs.
        wbView.ActiveWorkbookSet.Calculate()

        Try
            wbView.BeginUpdate()

            Dim i As Integer = 0

            ' Painting applies only when the merged IV2 block says MATERIAL or WORKFORCE, IK1
            ' equals 2 and the summary's O3 equals 2; all three conditions must hold.
            Dim EstimationHasResourceColumnsWithCoeffs As Boolean = (Sheet.Range("IV2").MergeArea.Text = "MATERIAL" _
                                                                    Or Sheet.Range("IV2").MergeArea.Text = "WORKFORCE") _
                                                                    AndAlso (Sheet.Range("IK1").Value = 2 AndAlso
                                                                    (wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("O3").Value = 2))

            ' Exit Sub inside the Try still runs the Finally block, so EndUpdate always balances
            ' the BeginUpdate above.
            If EstimationHasResourceColumnsWithCoeffs = False Then Exit Sub


            Dim ColumnFactor0 As Integer = 0
            Dim ColumnFactor1 As Integer = 0
            Dim ColumnFactor2 As Integer = 0

            If EstimationHasResourceColumnsWithCoeffs = True Then
                GetFactorColumns(Sheet, ColumnFactor0, ColumnFactor1, ColumnFactor2)
            End If

            ' GetFactorColumns leaves a column at 0 when its marker is missing, so both FACTOR1
            ' and FACTOR2 must have been found past column 0 before any cell is painted.
            If (ColumnFactor1) > 0 And (ColumnFactor2) > 0 Then

                ' A valid explicit range is used as given; otherwise every data row is painted.
                ' For example, FromRow 0 and NbRows 5 give rows 11 to 15 (zero-based indexes).
                Dim _FromRow As Integer = IIf(FromRow > 0 And ToRow >= FromRow, FromRow, 11)
                Dim _ToRow As Integer = IIf(FromRow > 0 And ToRow >= FromRow, ToRow, 10 + NbRows)

                i = _FromRow
                Do While i <= _ToRow

                    ' Column index 245 is zero-based column IL, where RestoreFactorsToAllSheets
                    ' writes ABSOLUTE, RELATIVE or NO. ABSOLUTE rows paint the FACTOR2 cell and
                    ' RELATIVE rows paint the FACTOR1 cell.
                    If Sheet.Range(i, 245).Text = "ABSOLUTE" Then
                        ' The appended space keeps Left well defined on an empty formula. An empty
                        ' cell yields " " and is painted as a hard-entered value. Formula cells
                        ' get palette index 35; typed values get index 5 with font index 2 in
                        ' bold.
                        If Left(Sheet.Range(i, ColumnFactor2).Formula & " ", 1) = "=" Then
                            Sheet.Range(i, ColumnFactor2).Interior.ColorIndex = 35
                        Else
                            Sheet.Range(i, ColumnFactor2).Interior.ColorIndex = 5
                            Sheet.Range(i, ColumnFactor2).Font.ColorIndex = 2
                            Sheet.Range(i, ColumnFactor2).Font.Bold = True
                        End If
                    ElseIf Sheet.Range(i, 245).Text = "RELATIVE" Then
                        If Left(Sheet.Range(i, ColumnFactor1).Formula & " ", 1) = "=" Then
                            Sheet.Range(i, ColumnFactor1).Interior.ColorIndex = 35
                        Else
                            Sheet.Range(i, ColumnFactor1).Interior.ColorIndex = 5
                            Sheet.Range(i, ColumnFactor1).Font.ColorIndex = 2
                            Sheet.Range(i, ColumnFactor1).Font.Bold = True
                        End If
                    End If

                    i += 1
                Loop

            End If
        Finally
            wbView.EndUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' Scans zero-based columns 0 to 255 on the row LastRow + 3 for the marker texts. The scan
    ''' stops at FACTOR2, so markers to its right are never seen. If a marker repeats left of
    ''' FACTOR2, the last one found wins. Markers that are not found leave the ByRef argument
    ''' unchanged, and callers pass 0.
    ''' </summary>
    Private Sub GetFactorColumns(ByVal Sheet As IWorksheet, ByRef ColumnFactor0 As Integer, ByRef ColumnFactor1 As Integer, ByRef ColumnFactor2 As Integer)
        Dim LastRow As Integer = QDAPI.Estimate.GetLastRow(Sheet)

        Dim Col As Integer = 0
        Do

            If Sheet.Range(LastRow + 3, Col).Text = "FACTOR0" Then
                ColumnFactor0 = Col
            Else
                If Sheet.Range(LastRow + 3, Col).Text = "FACTOR1" Then
                    ColumnFactor1 = Col
                Else
                    If Sheet.Range(LastRow + 3, Col).Text = "FACTOR2" Then
                        ColumnFactor2 = Col
                        Exit Do
                    End If
                End If
            End If
            Col += 1
        Loop Until Col > 255
    End Sub

    ''' <summary>
    ''' Converts a zero-based column index into its letter label. For example, 27 becomes 28, so
    ''' (28-1)/26 &gt;= 1 emits "A" and j drops to 2; j &lt;= 26 ends the loop and Chr(64+2) appends
    ''' "B", giving "AB". Inputs below 0 or of 999 and above return "".
    ''' </summary>
    Private Function Num2Column(ByVal Value As Integer) As String 'Converts column number to column label letter
        'Chr(65)=A
        'Conversion starts with 1 = A 
        Value += 1
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim Result As String = ""

        If Value <= 0 Or Value > 999 Then
            Num2Column = ""
        Else
            Num2Column = ""
            j = Value
            i = 1
            'calculate number of characters required for value
            Do While Int((j - 1) / (26 ^ i)) > 26 : i += 1 : Loop
            Do
                If (j - 1) / (26 ^ i) >= 1 Then
                    Result = Result & Chr(64 + Int((j - 1) / (26 ^ i)))
                    j -= Int((j - 1) / (26 ^ i)) * 26 ^ i
                    i -= 1
                End If
            Loop Until j <= 26

            ' Once j is at most 26 it is the final letter; j Mod 27 leaves values 1 to 26
            ' unchanged.
            Result = Result & Chr(64 + j Mod 27)
            Num2Column = Result
        End If


    End Function

    Private Sub Editing_Timer_Tick(sender As Object, e As EventArgs) Handles Editing_Timer.Tick

        ' Disabling the timer first makes each Start produce a single repaint, using the sheet and
        ' row range stored in PassedPaintingData.
        Editing_Timer.Enabled = False

        PassedPaintingData.MySheet.Unprotect("")

        AssignFactors(PassedPaintingData.MySheet, True, PassedPaintingData.StartRow, PassedPaintingData.EndRow)

        PassedPaintingData.MySheet.Protect("")

    End Sub
    ''' <summary>
    ''' Visits every MATERIAL or WORKFORCE sheet except the two templates, whose names are compared
    ''' case-insensitively. It clears the factors, then resets the formatting of all data rows
    ''' between the FACTOR1 and FACTOR2 columns and locks them.
    ''' </summary>
    Private Sub CleanFactorsInAllSheets()

        Dim EstimationSheet As IWorksheet = Nothing
        For Each EstimationSheet In wbView.ActiveWorkbook.Sheets

            If EstimationSheet.Name.ToLower <> "Workforce_Template".ToLower _
               And EstimationSheet.Name.ToLower <> "Material_Template".ToLower _
               AndAlso _
               (EstimationSheet.Range("IV2").MergeArea.Text = "MATERIAL" Or EstimationSheet.Range("IV2").MergeArea.Text = "WORKFORCE") Then

                Dim MaxRows As Integer = estimate.GetNbOfRows(EstimationSheet)
                Dim ColumnFactor0 As Integer = 0
                Dim ColumnFactor1 As Integer = 0
                Dim ColumnFactor2 As Integer = 0

                EstimationSheet.Unprotect("")

                GetFactorColumns(EstimationSheet, ColumnFactor0, ColumnFactor1, ColumnFactor2)

                CleanFactors(EstimationSheet, MaxRows, ColumnFactor1, ColumnFactor2, False, 0, 0)

                ' Colour indexes -2 and -1 and normal weight replace the highlighting applied by
                ' PaintCoefficientsColumns; Locked = True takes effect once the sheet is protected
                ' again below.
                EstimationSheet.Range(11, ColumnFactor1, 10 + MaxRows, ColumnFactor2).Interior.ColorIndex = -2
                EstimationSheet.Range(11, ColumnFactor1, 10 + MaxRows, ColumnFactor2).Font.ColorIndex = -1
                EstimationSheet.Range(11, ColumnFactor1, 10 + MaxRows, ColumnFactor2).Font.Bold = False
                EstimationSheet.Range(11, ColumnFactor1, 10 + MaxRows, ColumnFactor2).Locked = True

                EstimationSheet.Protect("")

            End If

        Next

    End Sub

    ''' <summary>
    ''' Rewrites factor cells from the hidden source columns. With RestoreOnlyFormulas False, the
    ''' sheets are cleaned first and both formulas and plain values are restored. With True, only
    ''' cells whose source text starts with "=" are rewritten, and existing hard values stay.
    ''' </summary>
    Private Sub RestoreFactorsToAllSheets(ByVal RestoreOnlyFormulas As Boolean)
        If RestoreOnlyFormulas = False Then CleanFactorsInAllSheets()


        Dim EstimationSheet As IWorksheet = Nothing
        Dim Row As Integer = 0
        For Each EstimationSheet In wbView.ActiveWorkbook.Sheets

            If EstimationSheet.Name.ToLower <> "Workforce_Template".ToLower _
                                           And EstimationSheet.Name.ToLower <> "Material_Template".ToLower _
                                           AndAlso _
                                           (EstimationSheet.Range("IV2").MergeArea.Text = "MATERIAL" Or EstimationSheet.Range("IV2").MergeArea.Text = "WORKFORCE") Then


                Dim MaxRows As Integer = estimate.GetNbOfRows(EstimationSheet)
                Dim ColumnFactor0 As Integer = 0
                Dim ColumnFactor1 As Integer = 0
                Dim ColumnFactor2 As Integer = 0

                EstimationSheet.Unprotect("")

                GetFactorColumns(EstimationSheet, ColumnFactor0, ColumnFactor1, ColumnFactor2)

                ' O3 on the summary sheet selects the source. Mode 2 reads a per-row mode from IG
                ' and its value from IF; mode 3 reads IH; mode 4 reads II. Other values leave the
                ' sheet unchanged apart from the unprotect and protect.
                Select Case wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("O3").Value

                    Case 2
                        For Row = 11 To 10 + MaxRows
                            ' Row is a zero-based index, so the A1 address uses Row + 1. For
                            ' example, Row 11 reads IG12 on the same row.
                            Select Case EstimationSheet.Range("IG" & Format(Row + 1, "0")).Text
                                Case "ABSOLUTE"
                                    If Left(Trim(EstimationSheet.Range("IF" & Format(Row + 1, "0")).Text) & " ", 1) = "=" Then
                                        EstimationSheet.Range(Row, ColumnFactor2).Formula = Trim(EstimationSheet.Range("IF" & Format(Row + 1, "0")).Text)
                                    ElseIf RestoreOnlyFormulas = False Then
                                        EstimationSheet.Range(Row, ColumnFactor2).Value = EstimationSheet.Range("IF" & Format(Row + 1, "0")).Value
                                    End If
                                    ' IL holds the row mode read back by PaintCoefficientsColumns
                                    ' through column index 245. Rows with any other IG text get
                                    ' "NO" and are not painted.
                                    EstimationSheet.Range("IL" & Format(Row + 1, "0")).Value = "ABSOLUTE"
                                    ' AssignFactors runs again for each ABSOLUTE or RELATIVE row,
                                    ' right after that row's factor cell has been written.
                                    AssignFactors(EstimationSheet, True, 0, 0)
                                Case "RELATIVE"
                                    If Left(Trim(EstimationSheet.Range("IF" & Format(Row + 1, "0")).Text) & " ", 1) = "=" Then
                                        EstimationSheet.Range(Row, ColumnFactor1).Formula = Trim(EstimationSheet.Range("IF" & Format(Row + 1, "0")).Text)
                                    ElseIf RestoreOnlyFormulas = False Then
                                        EstimationSheet.Range(Row, ColumnFactor1).Value = EstimationSheet.Range("IF" & Format(Row + 1, "0")).Value
                                    End If
                                    EstimationSheet.Range("IL" & Format(Row + 1, "0")).Value = "RELATIVE"
                                    AssignFactors(EstimationSheet, True, 0, 0)
                                Case Else
                                    EstimationSheet.Range("IL" & Format(Row + 1, "0")).Value = "NO"
                            End Select
                            ' Zeroes the FACTOR2 cell in the first row after the data, on every
                            ' iteration of the row loop.
                            EstimationSheet.Range(11 + MaxRows, ColumnFactor2).Value = 0
                        Next

                    Case 3
                        For Row = 11 To 10 + MaxRows
                            If Left(Trim(EstimationSheet.Range("IH" & Format(Row + 1, "0")).Text) & " ", 1) = "=" Then
                                EstimationSheet.Range(Row, ColumnFactor2).Formula = Trim(EstimationSheet.Range("IH" & Format(Row + 1, "0")).Text)
                            ElseIf RestoreOnlyFormulas = False Then
                                EstimationSheet.Range(Row, ColumnFactor2).Value = EstimationSheet.Range("IH" & Format(Row + 1, "0")).Value ' Fixed Amount
                            End If
                        Next


                    Case 4 ' Fixed cost ratio

                        For Row = 11 To 10 + MaxRows
                            If Left(Trim(EstimationSheet.Range("II" & Format(Row + 1, "0")).Text) & " ", 1) = "=" Then
                                EstimationSheet.Range(Row, ColumnFactor2).Formula = Trim(EstimationSheet.Range("II" & Format(Row + 1, "0")).Text)
                            ElseIf RestoreOnlyFormulas = False Then
                                ' An empty II source is written as 0 rather than left blank.
                                If IsNothing(EstimationSheet.Range("II" & Format(Row + 1, "0")).Value) Then
                                    EstimationSheet.Range(Row, ColumnFactor2).Value = 0
                                Else
                                    EstimationSheet.Range(Row, ColumnFactor2).Value = EstimationSheet.Range("II" & Format(Row + 1, "0")).Value
                                End If
                            End If
                        Next

                End Select

                EstimationSheet.Protect("")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes the tagged copies of one master, those whose IV4 equals ColumnID and whose IV5 is
    ''' not empty, when their IV6 item is no longer in fielditems. Item matching is case-sensitive.
    ''' Sheets are collected first and deleted afterwards, so the worksheet collection is not
    ''' changed while it is being enumerated.
    ''' </summary>
    Private Sub RemoveDuplicateSheets(ByVal ColumnID As String, ByVal fielditems As List(Of String))
        Dim sheet_list = New List(Of IWorksheet)
        For Each s As IWorksheet In wbView.ActiveWorkbook.Worksheets

            If s.Cells("IV4").Text = ColumnID _
            AndAlso s.Cells("IV5").Text <> "" _
            AndAlso Not fielditems.Contains(s.Cells("IV6").Text) _
            Then
                sheet_list.Add(s)
            End If
        Next
        For Each s In sheet_list

            s.Delete()
        Next
    End Sub

    ''' <summary>
    ''' Ensures one sheet per item, named master name, "_" and the item, with IV5 holding the field
    ''' and IV6 the item. An existing copy is overwritten with the master's content; otherwise a new
    ''' copy is placed after the previous one. An empty field or item list changes nothing.
    ''' </summary>
    Private Sub DuplicateSheets(ByVal MasterSheet As IWorksheet, ByVal Field As String, ByVal FieldItems As List(Of String))
        wbView.BeginUpdate()

        Try

            If Field <> "" And FieldItems.Count >= 1 Then
                Dim PreviousSheet = MasterSheet
                For Each ip In FieldItems
                    Dim foundSheet = False
                    ' A copy is recognised by the same IV4 as the master, a non-empty IV5 and an
                    ' IV6 equal to the item; the first match is reused.
                    For Each s As IWorksheet In MasterSheet.Workbook.Worksheets

                        If s.Cells("IV4").Text = MasterSheet.Cells("IV4").Text _
                        AndAlso s.Cells("IV5").Text <> "" _
                        AndAlso s.Cells("IV6").Text = ip _
                        Then
                            'overwrite breakdown 1
                            s.Unprotect("")
                            MasterSheet.UsedRange.Copy(s.Cells("A1"))

                            ' A second copy of the used range with paste type 2 and no operation
                            ' follows the full copy into A1.
                            MasterSheet.UsedRange.Copy(s.Cells("A1"), CType(2, PasteType), PasteOperation.None, False, False)

                            ' Each used row's outline level and hidden state are mirrored one by
                            ' one from the master.
                            For j As Integer = MasterSheet.UsedRange.Row To MasterSheet.UsedRange.Row + MasterSheet.UsedRange.RowCount - 1

                                s.Cells(j, 0).EntireRow.OutlineLevel = MasterSheet.Cells(j, 0).EntireRow.OutlineLevel
                                s.Cells(j, 0).EntireRow.Hidden = MasterSheet.Cells(j, 0).EntireRow.Hidden
                            Next

                            s.Name = MasterSheet.Name & "_" & ip

                            estimate.ChangeOverheadSheetName(s, MasterSheet.Name & "_" & ip, False, "", False)

                            s.Unprotect("")
                            s.Cells("IV5").Value = Field
                            s.Cells("IV6").Value = ip

                            ' B3 receives the content of A3, and A1 shows the sheet's final name
                            ' as set by ChangeOverheadSheetName.
                            s.Cells("A3").Copy(s.Cells("B3"))

                            s.Cells("A1").Value = s.Name
                            s.Cells("A2").Value = "" 'description
                            s.Protect("")
                            ' Chaining PreviousSheet keeps the copies in item order; each new
                            ' sheet is inserted after the sheet handled for the previous item.
                            PreviousSheet = s
                            foundSheet = True
                            Exit For
                        End If
                    Next

                    If foundSheet = False Then
                        'add new resource sheet
                        Dim NewSheet As IWorksheet = MasterSheet.CopyAfter(PreviousSheet)

                        estimate.ChangeOverheadSheetName(NewSheet, MasterSheet.Name & "_" & ip, False, "", False)

                        NewSheet.Unprotect("")
                        NewSheet.Cells("IV5").Value = Field
                        NewSheet.Cells("IV6").Value = ip

                        NewSheet.Cells("A3").Copy(NewSheet.Cells("B3"))

                        NewSheet.Cells("A1").Value = NewSheet.Name

                        NewSheet.Protect("")
                        PreviousSheet = NewSheet
                    End If
                Next
            End If

        Finally
            wbView.EndUpdate()

        End Try

    End Sub

    ''' <summary>
    ''' Fills the selected columns, plus any newly inserted ones, with one breakdown column per
    ''' item. ColumnToInsert maps a column index to the item index it shows. Selected columns that
    ''' already show a matching item are kept; remaining columns take unused items, and columns left
    ''' without an item are deleted.
    ''' </summary>
    Private Sub InsertColumnswithbreakdown1(ByVal BreakdownField As String, ByVal Field As String, ByVal FieldItems As List(Of String), ByVal MultipleColumns As Boolean, ByVal ReplaceCurrentSelection As Boolean, ByVal BelongsToSet As Boolean)

        Try
            wbView.BeginUpdate()
            SheetEdited = True

            ' A missing list counts as empty, which still produces one column with an empty item
            ' (see the loop below).
            If FieldItems Is Nothing Then FieldItems = New List(Of String)
            Dim NbInserts As Integer = Math.Max(FieldItems.Count, 1)

            Dim Values As String = ""


            Dim ColumnToInsert = New Dictionary(Of Integer, Integer)


            ' In single-column mode all items are joined with commas into one item, so one column
            ' covers them all.
            If MultipleColumns = False Then
                For Each Itm In FieldItems
                    Values &= Itm & ","
                Next

                Values = Values.TrimEnd(",")

                FieldItems = New List(Of String)
                FieldItems.Add(Values)

                NbInserts = 1

            End If

            Dim FirstColumn As Integer = wbView.ActiveCell.Column
            ' Without ReplaceCurrentSelection no selected column is reused, so all NbInserts
            ' columns are inserted at the active column.
            Dim NbSelectedColumns = If(ReplaceCurrentSelection, wbView.RangeSelection.ColumnCount, 0)
            Dim LastColumn As Integer = FirstColumn + NbSelectedColumns
            Dim PossibleColumnCount As Integer = 0
            If NbInserts > NbSelectedColumns Then
                PossibleColumnCount = InsertColumnsAndSets(QDAPI.Estimate.KindOfColumns.Columns, NbInserts - NbSelectedColumns, LastColumn)
                ' -1 aborts, with EndUpdate still run by the Finally block. When replacing the
                ' selection, the inserted block must start at LastColumn, directly after the
                ' selection; otherwise nothing is written.
                If PossibleColumnCount = -1 Then
                    Exit Sub
                Else
                    If PossibleColumnCount <> LastColumn And ReplaceCurrentSelection Then
                        MdlCommonQDV.MsgBox("Info for development: Could not insert the columns at the requested position", MsgBoxStyle.Exclamation, "", 0)
                        Exit Sub
                    End If
                End If


            End If
            Dim ActiveSheet As IWorksheet = wbView.ActiveWorksheet

            Dim colinfo = estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.All, False, "")
            Dim BreakdownFieldInfo = colinfo(BreakdownField)
            ' Fields that depend on the selling-price calculation display as "Selling" and others
            ' as "Costs". The four coefficient hard columns override this with an editable
            ' Negotiation or Efficiency mode.
            Dim DisplayMode As String = If(estimate.GetFieldsDependingOnCalcSellingPrices.Contains(BreakdownField), "Selling", "Costs")
            Dim CanEdit As Boolean = False
            Select Case BreakdownFieldInfo.HardColumnName
                Case "CoefficientMT"
                    CanEdit = True
                    DisplayMode = "Negotiation"
                Case "CoefficientMTPct"
                    CanEdit = True
                    DisplayMode = "Negotiation"
                Case "CoefficientWF"
                    CanEdit = True
                    DisplayMode = "Efficiency"
                Case "CoefficientWFPct"
                    CanEdit = True
                    DisplayMode = "Efficiency"
                Case Else
                    CanEdit = False
            End Select

            ' Header rows are zero-based indexes 4 to 9. The footer cells sit at LastRow + 2 (CAN
            ' EDIT), LastRow + 5 (FREE_SET) and LastRow + 9 (display mode).
            Dim LastRow As Integer = QDAPI.Estimate.GetLastRow(ActiveSheet)
            ActiveSheet.Unprotect("")

            If ReplaceCurrentSelection = True Then
                For Column As Integer = FirstColumn To LastColumn - 1

                    Dim ColumnField = ActiveSheet.Cells(8, Column).Text
                    Dim ColumnFieldItem = ActiveSheet.Cells(9, Column).Text
                    For i As Integer = 0 To FieldItems.Count - 1

                        ' A selected column is reused when rows 8 and 9 already hold this field
                        ' and item, and no other column has taken that item yet.
                        If ColumnField = Field _
                        And ColumnFieldItem = FieldItems(i) _
                        And Not ColumnToInsert.ContainsValue(i) Then
                            ColumnToInsert.Add(Column, i)
                            ActiveSheet.Cells(7, Column).Value = BreakdownField
                            ActiveSheet.Cells(4, Column).Value = BreakdownFieldInfo.ParentNameL("")
                            ActiveSheet.Cells(LastRow + 9, Column).Value = DisplayMode

                            ActiveSheet.Cells(LastRow + 2, Column).Value = If(CanEdit, "CAN EDIT", "")

                            If BelongsToSet Then
                                ActiveSheet.Cells(LastRow + 5, Column).Value = "FREE_SET"
                            End If
                            Exit For
                        End If
                    Next

                Next
            Else
                ' Without replacement, writing starts at the position returned by
                ' InsertColumnsAndSets.
                FirstColumn = PossibleColumnCount
            End If
            Dim NbIter As Integer = Math.Max(NbInserts, NbSelectedColumns)

            For column As Integer = FirstColumn To FirstColumn + NbIter - 1

                If ColumnToInsert.ContainsKey(column) Then Continue For

                ' Each unassigned column takes the first unused item index. For example, with
                ' three selected columns where the middle one already shows item 1 of two, the
                ' first gets item 0, and the third finds indexes 0 and 1 used, exits at i >= Count
                ' - 1 and stays unassigned. With an empty list, i = 0 is taken with an empty item.
                For i As Integer = 0 To FieldItems.Count

                    If ColumnToInsert.ContainsValue(i) Then
                        If i >= FieldItems.Count - 1 Then Exit For
                        Continue For
                    End If

                    ActiveSheet.Cells(7, column).Value = BreakdownField
                    ActiveSheet.Cells(4, column).Value = BreakdownFieldInfo.ParentNameL("")
                    ActiveSheet.Cells(LastRow + 9, column).Value = DisplayMode

                    ActiveSheet.Cells(LastRow + 2, column).Value = If(CanEdit, "CAN EDIT", "")

                    If BelongsToSet Then
                        ActiveSheet.Cells(LastRow + 5, column).Value = "FREE_SET"
                    End If


                    If Field <> "" Then
                        ' A trailing "#" is removed for the lookup and appends the currency
                        ' resource text to the title in row 5.
                        Dim myFieldInfo = colinfo(Field.TrimEnd("#"))
                        If Field.EndsWith("#") Then
                            ActiveSheet.Cells(5, column).Value = BreakdownFieldInfo.ShownFieldNameL("") & " " & _
                        My.Resources.Resources.Overhead_For & " " & myFieldInfo.ShownName("") & " " & My.Resources.Resources.ExpressedInCurrency
                        Else
                            ActiveSheet.Cells(5, column).Value = BreakdownFieldInfo.ShownFieldNameL("") & " " & _
                             My.Resources.Resources.Overhead_For & " " & myFieldInfo.ShownName("")
                        End If
                        Dim s = If(i < FieldItems.Count, FieldItems(i), "")
                        ' The leading apostrophe stores the item as text, so row 9's Text matches
                        ' the raw item on a later reuse check.
                        ActiveSheet.Cells(6, column).Value = "'" & s
                        ActiveSheet.Cells(8, column).Value = Field
                        ActiveSheet.Cells(9, column).Value = "'" & s

                    Else
                        ActiveSheet.Cells(5, column).Value = BreakdownFieldInfo.ShownFieldNameL("")
                        ActiveSheet.Cells(6, column).Value = ""
                        ActiveSheet.Cells(8, column).Value = ""
                        ActiveSheet.Cells(9, column).Value = ""

                    End If

                    ColumnToInsert.Add(column, i)


                    Exit For


                Next
            Next

            ' Unassigned columns are deleted from right to left, so each deletion cannot shift the
            ' indexes of columns still to be visited.
            For column As Integer = FirstColumn + NbIter - 1 To FirstColumn Step -1

                If ColumnToInsert.ContainsKey(column) Then Continue For
                DeleteSelectedFields(column)

            Next

            ' Title merging runs after all headers are written and unused columns are removed,
            ' just before the sheet is protected again.
            QDAPI.Estimate.MergeTitles(ActiveSheet)


            ActiveSheet.Protect("")


        Finally
            wbView.EndUpdate()

        End Try


    End Sub


End Class
End Namespace
