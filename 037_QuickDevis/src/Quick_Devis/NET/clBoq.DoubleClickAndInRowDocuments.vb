' Manages double-clicks, sum formulas and per-row documents on the bill-of-quantities sheets: the
' condensed view (tab 0) and the expanded view (tab 1). Rows on the two sheets are linked by
' one-based row numbers held in condensed columns 226 and 228, so subtracting 1 gives the
' zero-based expanded row. Header rows at the top of the expanded sheet describe each column: its
' usage, template formula, identifier and permission letters. The methods read those rows before
' they write anything. Methods that change a document write the SQLite tables BOQ and
' DataBoQFreeCols first, then update the expanded marker cell and refresh the ribbon.
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports System.Data.Common
Imports System.Data.SQLite
Imports Elegant.Ui

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands

    'Column of the condensed row that contains the references of cells on the expanded line having to be summed

    Friend Sub AdaptSourceFileInExpanded(ByVal taskindex As String)

        Dim Infos As clBoq.RowInfo
        ' Nothing happens when the source-file column is absent (-1). An empty taskindex means a
        ' full refresh: the column is cleared and calculation stays manual until the Finally
        ' block. A task index rewrites only that task's cell and leaves the calculation mode
        ' alone.
        If ColumnSourceFile <> -1 Then
            wbView.BeginUpdate()
            frmEstimate.UnprotectBOQ()
            If taskindex = "" Then
                Infos = GetRowsInfo()
                ' Two clears cover the normal rows and the rows after the option header. The
                ' option header row itself is left as it is. This means names from rows that no
                ' longer have a source file do not survive the refresh.
                ExpandedWorksheet.Cells(Infos.FirstRowInExpanded, ColumnSourceFile, Infos.LastNormalRow, ColumnSourceFile).ClearContents()
                ExpandedWorksheet.Cells(Infos.OptionHeaderRow + 1, ColumnSourceFile, Infos.LastRowInExpanded, ColumnSourceFile).ClearContents()
                wbView.ActiveWorkbookSet.Calculation = Calculation.Manual
            End If
            Try
                ' Only rows of the current progress statement that have a screen position
                ' (BOQPosOnScreen >= 0) are read, so hidden rows get no value.
                Dim where As String = "WHERE ProgressStatementItBelongs = " & estimate.progressstatement & " AND BOQPosOnScreen >= 0 AND ColumnID = '_SourceFile'"
                If taskindex <> "" Then
                    where += " AND BOQHexIndex = @taskindex"
                End If
                Dim cmdSelectSourceFile As New SQLiteCommand("Select BOQPosOnScreen, TextValue from BOQ b Inner Join DataBoQFreeCols d ON b.RowID = d.IDInBoQ " & where & " Order By BOQPosOnScreen", estimate.EstimateConnection)
                If taskindex <> "" Then
                    cmdSelectSourceFile.Parameters.AddWithValue("@taskindex", taskindex)
                End If
                Dim adpt As New SQLiteDataAdapter(cmdSelectSourceFile)
                Dim dt As New DataTable
                adpt.Fill(dt)
                Dim i As Integer, j As Integer
                For Each dr As DataRow In dt.Rows
                    ' BOQPosOnScreen is zero-based, so 1 is added to reach the condensed row.
                    ' Example: position 4 reads condensed row 5. If column 226 there holds 18, the
                    ' text goes to zero-based expanded row 17.
                    i = dr("BOQPosOnScreen") + 1
                    j = CondensedWorksheet.Cells(i, 226).Value - 1
                    DetailedValues.SetText(j, ColumnSourceFile, dr("TextValue"))
                Next

            Finally
                ' Protection, calculation mode and EndUpdate are restored even if the query or the
                ' fill throws. Calculation goes back to automatic only in the full-refresh case,
                ' because only that branch set it to manual.
                frmEstimate.ProtectBOQ()
                If taskindex = "" Then
                    wbView.ActiveWorkbookSet.Calculation = Calculation.Automatic
                End If
                wbView.EndUpdate()
            End Try

        End If
    End Sub

    Friend Sub ReInit()

        ' Reapplies every display option of the sheets in sequence: calculation settings, spacing,
        ' panes, gridlines, widths, colours and roundings, then the general reformat, and the
        ' ribbon last.
        SetCalculationOptions()
        AdaptSpacing()
        AdaptFreezePanes()
        AdaptGridlines()
        AdaptColumnWidth()
        SetHeaderBackgroundColor()
        SetPriceBackgroundColor()
        SetRoundingsForSellingPrices()
        ReFormat()
        AdaptRibbon()

    End Sub

    'Parameters:
    'column: the column to process, starting with 4 to 225 or 226 (so 2 to 223 or 224 because of columns A and B), or maybe as low as 0 when called from DeserializeSLTemplate
    Private Sub CreateSumFields(ByVal column As Integer, Optional ByVal TakeWBSIntoAccountUsage As Boolean = False)
        'always called within begin update and update calculation options

        Dim Usage As String
        ' With TakeWBSIntoAccountUsage, only the "W" marker in header row 6 decides the usage: Sum
        ' if it is present, otherwise Nothing, which blanks the cell.
        If TakeWBSIntoAccountUsage Then
            If ExpandedWorksheet.Cells(6, column).Text.Contains("W") Then
                Usage = "Sum"
            Else
                Usage = "Nothing"
            End If
        Else
            ' Without the WBS flag, a column is skipped in three cases: it carries "C" in row 8,
            ' its identifier in row 7 is _Owner or _MergeId, or row 9 holds "T" while its caption
            ' in row 2 is empty. Otherwise the usage comes from row 3.
            If ExpandedWorksheet.Cells(8, column).Text.Contains("C") 'if column is in override mode, return right away
                Exit Sub
            End If
            Select Case ExpandedWorksheet.Cells(7, column).Text
                Case "_Owner", "_MergeId"
                    Exit Sub
            End Select
            If ExpandedWorksheet.Cells(9, column).Text.ToUpper.Contains("T") AndAlso ExpandedWorksheet.Cells(2, column).Text = "" Then
                'if the column is not displayed in BoQ, no need to go further
                Exit Sub
            End If
            Usage = ExpandedWorksheet.Cells(3, column).Text
        End If

        Dim infos As clBoq.RowInfo = GetRowsInfo()

        Try
            ' Manual calculation while the formulas are written. The Finally block then runs a
            ' single Calculate before switching back to automatic, so the sheet is recalculated
            ' even if a write fails.
            wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual

            For i As Integer = infos.FirstRowInCondensed To infos.LastRowInCondensed
                ' Only condensed rows with a value in column 221 equal to 0 receive a field. Rows
                ' whose cell in 221 is empty are skipped.
                If CondensedValues.Item(i, 221) IsNot Nothing Then
                    If CondensedValues.Item(i, 221).Number = 0 Then
                        ' Column 226 gives the first expanded row of the block and column 228 the
                        ' row that receives the formula. Both are stored one-based, hence the
                        ' minus 1.
                        Dim Boqcondensedrow As Integer = CondensedValues.Item(i, 226).Number - 1
                        Dim BoqExpandedrow As Integer = CondensedValues.Item(i, 228).Number - 1
                        If Usage = "Nothing" Then
                            DetailedValues.SetText(BoqExpandedrow, column, "")
                        ElseIf Usage = "Sum" Then
                            ' Sums this column over the block for the rows whose level in column C
                            ' is the receiving row's level plus one, then multiplies by the
                            ' quantity, or by 0 when the quantity is not a number. Example:
                            ' 226=10, 228=14, quantity column E, current column H and ";" as
                            ' separator give
                            ' =IF(IsNumber(E14);E14;0)*SUMIF(C10:C14;C$14+1;H10:H14).
                            DetailedValues.SetFormula(BoqExpandedrow, column, "=IF(IsNumber(" & QDAPI.Common.GetColumnAsLetters(ColumnQty) & Format(BoqExpandedrow + 1, "0") & ")" & QDAPI.Common.ListSeparator _
                                & QDAPI.Common.GetColumnAsLetters(ColumnQty) & Format(BoqExpandedrow + 1, "0") & QDAPI.Common.ListSeparator & "0) *SUMIF(C" & Format(Boqcondensedrow + 1, "0") & _
                                ":C" & Format(BoqExpandedrow + 1, "0") & QDAPI.Common.ListSeparator & "C$" & Format(BoqExpandedrow + 1, "0") & "+1" & QDAPI.Common.ListSeparator & QDAPI.Common.GetColumnAsLetters(column) & Format(Boqcondensedrow + 1, "0") & ":" & QDAPI.Common.GetColumnAsLetters(column) & Format(BoqExpandedrow + 1, "0") & ")")
                        ElseIf Usage = "Formula" Then
                            ' Copies only the template formula from header row 4 of the same
                            ' column. Its relative references shift to the target row as in a
                            ' normal paste.
                            ExpandedWorksheet.Cells(4, column).Copy(ExpandedWorksheet.Cells(BoqExpandedrow, column), PasteType.Formulas, PasteOperation.None, False, False)
                        End If
                    End If
                End If
            Next
        Finally
            wbView.ActiveWorkbookSet.Calculate()
            wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
        End Try


    End Sub

    Friend Sub DoubleClick()

        ' Cette Sub gère le Double_Click dans le BoQ avec vérifications de position Produit et 
        ' Prix Unitaire Vendu
        Dim pricedCell As Boolean = False
        ' In the condensed view the flags come from column 223 (formula when not 0), column 230
        ' (composed product when above 0) and column 221 (element when 1). A plain element is
        ' priced in column 4, a formula element in column 5. Composed products are never priced.
        If wbView.ActiveTabIndex = 0 Then

            If wbView.ActiveCell.Row >= 2 AndAlso CondensedValues.Item(wbView.ActiveCell.Row, 223) IsNot Nothing Then
                Dim Formula As Boolean = CondensedValues.Item(wbView.ActiveCell.Row, 223).Number <> 0
                Dim IsComposedProduct As Boolean = CondensedValues.Item(wbView.ActiveCell.Row, 230).Number > 0
                If CondensedValues.Item(wbView.ActiveCell.Row, 221).Number = 1 AndAlso Not IsComposedProduct Then
                    'Must be an element
                    If Not Formula Then
                        If wbView.ActiveCell.Column = 4 Then 'Double click or lowest level price
                            pricedCell = True
                        End If
                    ElseIf wbView.ActiveCell.Column = 5 Then
                        pricedCell = True
                    End If
                End If

            End If
        ElseIf wbView.ActiveTabIndex = 1 Then

            ' Zero-based rows 10 and 11 open the column-properties editor. Processing does not
            ' stop there, so the column checks below still run for the same click.
            If wbView.ActiveCell.Row = 10 Or wbView.ActiveCell.Row = 11 Then
                EditColumnProperties()
            End If

            ' The document column follows letter rules in row 9, case-insensitively: "B" for line
            ' products and their elements, "M" for breakdowns, subtotals, tasks and formulas, "T"
            ' for grand totals and periods. Formula contexts and any other context do nothing.
            If wbView.ActiveCell.Column = ColumnDocument Then
                Select Case GetContext2(Nothing, False, False)
                    Case QDAPI.Common.Context.BoQFormula, QDAPI.Common.Context.ExpandedOnlyFormula
                        Exit Sub
                    Case QDAPI.Common.Context.LineProduct, QDAPI.Common.Context.ElementInLineProduct
                        If Not ExpandedWorksheet.Cells(9, ColumnDocument).Text.ToUpper.Contains("B") Then
                            Exit Sub       'one cannot duplicate a line with a document within. Moreover the user cannot edit inlinedocs
                        End If
                    Case QDAPI.Common.Context.BreakDown, QDAPI.Common.Context.SubTotal, QDAPI.Common.Context.TaskWithoutChild, QDAPI.Common.Context.TaskWithChildren, QDAPI.Common.Context.Formula
                        If Not ExpandedWorksheet.Cells(9, ColumnDocument).Text.ToUpper.Contains("M") Then
                            Exit Sub
                        End If
                    Case QDAPI.Common.Context.GrandTotal, QDAPI.Common.Context.Period
                        If Not ExpandedWorksheet.Cells(9, ColumnDocument).Text.ToUpper.Contains("T") Then
                            Exit Sub
                        End If
                    Case Else
                        Exit Sub
                End Select
                EditInrowDocument()

            ElseIf wbView.ActiveCell.Column = ColumnWorkbook Then

                ' Same letter rules as the document column, applied to row 9 of the workbook
                ' column before the in-row workbook editor opens.
                Select Case GetContext2(Nothing, False, False)
                    Case QDAPI.Common.Context.BoQFormula, QDAPI.Common.Context.ExpandedOnlyFormula
                        Exit Sub
                    Case QDAPI.Common.Context.LineProduct, QDAPI.Common.Context.ElementInLineProduct
                        If Not ExpandedWorksheet.Cells(9, ColumnWorkbook).Text.ToUpper.Contains("B") Then
                            Exit Sub       'one cannot duplicate a line with a document within. Moreover the user cannot edit inlinedocs
                        End If
                    Case QDAPI.Common.Context.BreakDown, QDAPI.Common.Context.SubTotal, QDAPI.Common.Context.TaskWithoutChild, QDAPI.Common.Context.TaskWithChildren, QDAPI.Common.Context.Formula
                        If Not ExpandedWorksheet.Cells(9, ColumnWorkbook).Text.ToUpper.Contains("M") Then
                            Exit Sub  'user has to be in ManageBoQ to do this
                        End If
                    Case QDAPI.Common.Context.GrandTotal, QDAPI.Common.Context.Period
                        If Not ExpandedWorksheet.Cells(9, ColumnWorkbook).Text.ToUpper.Contains("T") Then
                            Exit Sub  'a grand total has no workbook by definition
                        End If
                    Case Else
                        Exit Sub
                End Select
                EditInRowWorkbook("")
            ElseIf wbView.ActiveCell.Column = ColumnHasWBSVariables Then
                EditWBSVariablesFromInterraction()
            ElseIf wbView.ActiveCell.Column = ColumnVariablesWorkbook Then
                EditVariablesWorkbookFromInterraction()
            ElseIf IsPricedCell(Nothing) Then
                pricedCell = True
            ElseIf estimate.GanttInWBS Then
                Select Case ExpandedWorksheet.Cells(7, wbView.ActiveCell.Column).Text
                    Case "TaskInGantt", "Gantt_Duration", "Gantt_StartDate", "Gantt_EndDate"
                        If frmEstimate.frmGantt Is Nothing Then
                            frmEstimate.frmGantt = New frmGantt(frmEstimate)
                            frmEstimate.frmGantt.Show(frmEstimate)
                        End If
                End Select
            End If
        End If

        ' Both views end here. A priced cell switches to the minutes workbook or the minutes; any
        ' other cell does nothing more.
        If pricedCell Then
            SwitchToMinutesWorkbookOrMinutes()
        End If

    End Sub

    Private Sub EditWBSVariablesFromInterraction()
        'same as EditWBSVariablesFromWBS but with a doubleclick on the cell in the expanded row
        Select Case GetContext2(Nothing, False, False)
            Case QDAPI.Common.Context.LineProduct, QDAPI.Common.Context.ElementInLineProduct
                If Not ExpandedWorksheet.Cells(9, ColumnHasWBSVariables).Text.ToUpper.Contains("B") Then
                    Exit Sub
                End If
            Case QDAPI.Common.Context.BreakDown, QDAPI.Common.Context.SubTotal, QDAPI.Common.Context.TaskWithoutChild, QDAPI.Common.Context.TaskWithChildren, QDAPI.Common.Context.Formula
                If Not ExpandedWorksheet.Cells(9, ColumnHasWBSVariables).Text.ToUpper.Contains("M") Then
                    Exit Sub
                End If
            Case QDAPI.Common.Context.GrandTotal, QDAPI.Common.Context.Period
                If Not ExpandedWorksheet.Cells(9, ColumnHasWBSVariables).Text.ToUpper.Contains("T") Then
                    Exit Sub
                End If
            Case QDAPI.Common.Context.BoQFormula, QDAPI.Common.Context.ExpandedOnlyFormula
                Exit Sub
            Case Else
                Exit Sub
        End Select

        frmEstimate.EditWBSVariablesFromWBS()
    End Sub

    Private Sub EditVariablesWorkbookFromInterraction()
        'same as EditWorkbookVariablesFromWBS but with a doubleclick on the cell in the expanded row
        Select Case GetContext2(Nothing, False, False)
            Case QDAPI.Common.Context.LineProduct, QDAPI.Common.Context.ElementInLineProduct
                If Not ExpandedWorksheet.Cells(9, ColumnVariablesWorkbook).Text.ToUpper.Contains("B") Then
                    Exit Sub
                End If
            Case QDAPI.Common.Context.BreakDown, QDAPI.Common.Context.SubTotal, QDAPI.Common.Context.TaskWithoutChild, QDAPI.Common.Context.TaskWithChildren, QDAPI.Common.Context.Formula
                If Not ExpandedWorksheet.Cells(9, ColumnVariablesWorkbook).Text.ToUpper.Contains("M") Then
                    Exit Sub
                End If
            Case QDAPI.Common.Context.GrandTotal, QDAPI.Common.Context.Period
                If Not ExpandedWorksheet.Cells(9, ColumnVariablesWorkbook).Text.ToUpper.Contains("T") Then
                    Exit Sub
                End If
            Case QDAPI.Common.Context.BoQFormula, QDAPI.Common.Context.ExpandedOnlyFormula
                Exit Sub
            Case Else
                Exit Sub
        End Select

        frmEstimate.EditVariablesWorkbookFromWBS()

    End Sub

    Private Function IsPricedCell(Optional ByVal range As IRange = Nothing) As Boolean
        ' Without a range, the current selection is used. Only its top-left cell (Row, Column) is
        ' tested.
        If range Is Nothing Then
            range = wbView.RangeSelection
        End If
        ' Expanded columns 3, 17 and 1 hold the formula flag, the composed-product count and the
        ' element flag, mirroring condensed columns 223, 230 and 221. If either of the first two
        ' is empty, the result is False.
        If (DetailedValues.Item(range.Row, 3) IsNot Nothing) AndAlso (DetailedValues.Item(range.Row, 17) IsNot Nothing) Then
            Dim Formula As Boolean = DetailedValues.Item(range.Row, 3).Number <> 0 '=0 means it is not a formula
            Dim IsComposedProduct As Boolean = DetailedValues.Item(range.Row, 17).Number > 0
            If DetailedValues.Item(range.Row, 1).Number = 1 AndAlso Not IsComposedProduct Then
                'it must be an element
                If Not Formula Then
                    ' CondensedRefs maps an expanded column to its condensed column. The cell
                    ' counts as priced only when it maps to condensed column 4 on a non-formula
                    ' row, or to column 5 on a formula row.
                    If CondensedRefs.ContainsKey(range.Column) AndAlso CondensedRefs.Item(range.Column) = 4 Then  'Respectively, the price columns in the BoQ range (starting with A) and the Libelle Column when on a nonformula row in the BoQ
                        Return True
                    End If
                ElseIf CondensedRefs.ContainsKey(range.Column) AndAlso CondensedRefs.Item(range.Column) = 5 Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    Friend Sub EditInrowDocument()
        Dim taskindex As String = GetTaskIndex()
        Dim FileName As String
        ' Reads the stored document blob for the current task within the current progress
        ' statement. The task filter is added only when GetTaskIndex returns a value, and only the
        ' first returned row is used.
        Dim where As String = "WHERE ProgressStatementItBelongs = " & estimate.progressstatement & " AND ColumnID = '_Document'"
        If taskindex <> "" Then
            where += " AND BOQHexIndex = @taskindex"
        End If
        Dim cmdSelectSourceFile As New SQLiteCommand("Select Anydocument from BOQ b Inner Join DataBoQFreeCols d ON b.RowID = d.IDInBoQ " & where, estimate.EstimateConnection)
        If taskindex <> "" Then
            cmdSelectSourceFile.Parameters.AddWithValue("@taskindex", taskindex)
        End If
        Dim adpt As New SQLiteDataAdapter(cmdSelectSourceFile)
        Dim dt As New DataTable
        adpt.Fill(dt)
        Dim BoQAsPlainText As String

        ' A missing row and a null blob are both treated as "no document yet". Creation then also
        ' requires the CreateInRowDocument command to be enabled; otherwise the method does
        ' nothing.
        If dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)("Anydocument")) Then
            If ApplicationCommands.CreateInRowDocument.Enabled Then
                'it's a creation. The case "Then" where you just re edit the document is taken care of in ReImportDocument
                FileName = MelneRia.Utility.PrepareMergingSourceFile(estimate.MyAPI, estimate, Nothing, False, "", 0, False, False, Nothing)
                If MdlCommonQDV.Mainform IsNot Nothing Then
                    MdlCommonQDV.Mainform.EditFileInWord("", "WBS", FileName, False, "")
                End If

            End If
        Else
            'if we are here, there is and anydocument that exists, that needs to be modified
            Dim Binary() As Byte = dt.Rows(0)("Anydocument")
            Dim tempfile As String
            ' The blob is written to a temporary .docx so that Word edits a file, opened together
            ' with a freshly built merging source.
            tempfile = estimate.MyAPI.GetQdvTempFileName("docx", "QDVtemp_", False)
            estimate.MyAPI.MyBlobManager.ByteArrayToFile(Binary, tempfile)
            BoQAsPlainText = MelneRia.Utility.PrepareMergingSourceFile(estimate.MyAPI, estimate, Nothing, False, "", 0, False, False, Nothing)
            If MdlCommonQDV.Mainform IsNot Nothing Then
                MdlCommonQDV.Mainform.EditFileInWord(tempfile, "WBS", BoQAsPlainText, False, "")
            End If

        End If

    End Sub

    Friend Sub DeleteInrowDocument()
        Dim taskindex As String = GetTaskIndex()
        ' Only a 24-character task index is accepted. Any other value, including an empty one,
        ' leaves the method without touching the database.
        If taskindex.Length = 24 Then
            Dim cmd As New SQLiteCommand("Select Count(*) From DataBoQFreeCols Where IDInBoQ IN (Select RowID From BoQ Where ProgressStatementItBelongs = " & estimate.progressstatement & " AND BoQHexIndex = @taskindex) AND ColumnID = '_Document'", estimate.EstimateConnection)
            cmd.Parameters.AddWithValue("@taskindex", taskindex)
            ' The confirmation is shown only when a document row exists. Answering No leaves the
            ' data, the cell and the undo stack unchanged.
            If CInt(cmd.ExecuteScalar) > 0 Then
                If MdlCommonQDV.MsgBox(My.Resources.Resources.NoUndoPossibleContinue, MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                    cmd.CommandText = "Delete From DataBoQFreeCols Where IDInBoQ IN (Select RowID From BoQ Where ProgressStatementItBelongs = " & estimate.progressstatement & " AND BoQHexIndex = @taskindex) AND ColumnID = '_Document'"

                    cmd.ExecuteNonQuery()
                    ' After the delete, the estimate is flagged for saving. When the document
                    ' column exists, its marker cell is emptied.
                    estimate.mustrecord = True
                    If ColumnDocument <> -1 Then

                        Dim condensedrow As Integer
                        ' In the expanded view the active row is first mapped to its condensed
                        ' row. In the condensed view it already is one. Column 226 then gives the
                        ' expanded row to update.
                        If wbView.ActiveTabIndex = 1 Then
                            condensedrow = GetRowInCondensed(wbView.ActiveCell.Row)
                        Else
                            condensedrow = wbView.ActiveCell.Row
                        End If

                        Dim BoQExpandedRow As Integer = CondensedWorksheet.Cells(condensedrow, 226).Value - 1
                        StoreTextInExpandedCell(BoQExpandedRow, ColumnDocument, "")
                    End If
                    AdaptRibbon()
                    ' The undo stack is reinitialised after the delete.
                    clUndo.InitUndoStack()
                End If
            End If
        End If
    End Sub

    Friend Sub ImportInrowDocument()
        Dim filename As String = MelneRia.Utility.GetWordDocumentToImport()
        ' An empty file name from the picker means nothing was chosen, and nothing is imported.
        If filename <> "" Then
            ReImportDocument(filename, "WBS")
        End If
    End Sub

    Friend Sub ExportInrowDocument()
        Dim taskindex As String = GetTaskIndex()
        Dim where As String = "WHERE ProgressStatementItBelongs = " & estimate.progressstatement & " AND ColumnID = '_Document'"
        If taskindex <> "" Then
            where += " AND BOQHexIndex = @taskindex"
        End If
        Dim cmdSelectSourceFile As New SQLiteCommand("Select Anydocument from BOQ b Inner Join DataBoQFreeCols d ON b.RowID = d.IDInBoQ " & where, estimate.EstimateConnection)
        If taskindex <> "" Then
            cmdSelectSourceFile.Parameters.AddWithValue("@taskindex", taskindex)
        End If
        Dim adpt As New SQLiteDataAdapter(cmdSelectSourceFile)
        Dim dt As New DataTable
        adpt.Fill(dt)
        ' Nothing is exported when no document row matches. Otherwise the first row's blob is
        ' passed with a newly built merging source.
        If dt.Rows.Count >= 1 Then
            Dim Binary() As Byte = dt.Rows(0)("Anydocument")
            Dim BoQAsPlainText As String
            BoQAsPlainText = MelneRia.Utility.PrepareMergingSourceFile(estimate.MyAPI, estimate, Nothing, False, "", 0, False, False, Nothing)
            MelneRia.Utility.ExportWordDocument(estimate.MyAPI, Binary, BoQAsPlainText)
        End If

    End Sub

    Friend Sub ReImportDocument(ByVal FileName As String, ByVal Wordusage As String)
        ' Only Word usage "WBS" belongs to this sheet; other usages are ignored.
        If Wordusage <> "WBS" Then
            Exit Sub
        End If
        If estimate.UserProfile.GetColumnProfile("B", "_Document", "User", "").Editable Then
            ' Context gating applies only when a user path is set. Line products, breakdowns and
            ' grand totals pass directly. Formula contexts stop. Elements, subtotals, tasks,
            ' formulas and periods need AllInParentEnabled.
            If estimate.UserPath <> "" Then
                Select Case GetContext2(Nothing, False, False)
                    Case QDAPI.Common.Context.LineProduct, QDAPI.Common.Context.BreakDown, QDAPI.Common.Context.GrandTotal
                    Case QDAPI.Common.Context.BoQFormula, QDAPI.Common.Context.ExpandedOnlyFormula
                        Exit Sub
                    Case QDAPI.Common.Context.ElementInLineProduct, QDAPI.Common.Context.SubTotal, QDAPI.Common.Context.TaskWithoutChild, QDAPI.Common.Context.TaskWithChildren, QDAPI.Common.Context.Formula, QDAPI.Common.Context.Period
                        If Not frmEstimate.AllInParentEnabled Then
                            Exit Sub
                        End If
                    Case Else
                        Exit Sub
                End Select
            End If
            Dim taskindex As String = GetTaskIndex()
            Dim cmd As New SQLiteCommand("Select RowID From BoQ Where ProgressStatementItBelongs = " & estimate.progressstatement & " AND BoQHexIndex = @taskindex", estimate.EstimateConnection)
            cmd.Parameters.AddWithValue("@taskindex", taskindex)
            ' The BOQ RowID of the task is looked up before the length check and is used to key
            ' the free-column row.
            Dim RowId As Long = cmd.ExecuteScalar()

            ' Writes only for a 24-character task index. It tries an update first and inserts the
            ' row when the update matched none, so each BOQ row keeps at most one _Document row
            ' from this path. The file path is kept in TextValue.
            If taskindex.Length = 24 Then
                Dim Binary() As Byte = estimate.MyAPI.MyBlobManager.FileToByteArray(FileName)
                cmd.CommandText = "Update DataBoQFreeCols Set Anydocument = @Anydocument, TextValue = @FileName Where IDInBoQ = " & RowId & " AND ColumnID = '_Document'"
                QDAPI.Common.AddParameter2Cmd(cmd, "@Anydocument", DbType.Object, 8, Binary)
                cmd.Parameters.AddWithValue("@FileName", FileName)
                If cmd.ExecuteNonQuery = 0 Then
                    cmd.CommandText = "Insert Into DataBoQFreeCols (IdInBoQ, ColumnID, Anydocument, TextValue) Values (" & RowId & ", '_Document', @AnyDocument, @FileName)"
                    cmd.ExecuteNonQuery()

                End If
                ' After storing, the estimate is flagged for saving and "x" is written in the
                ' document column. The expanded row is found through column 226, as in
                ' DeleteInrowDocument.
                estimate.mustrecord = True
                If ColumnDocument <> -1 Then

                    Dim condensedrow As Integer
                    If wbView.ActiveTabIndex = 1 Then
                        condensedrow = GetRowInCondensed(wbView.ActiveCell.Row)
                    Else
                        condensedrow = wbView.ActiveCell.Row
                    End If

                    Dim BoQExpandedRow As Integer = CondensedWorksheet.Cells(condensedrow, 226).Value - 1
                    StoreTextInExpandedCell(BoQExpandedRow, ColumnDocument, "x")
                End If
                AdaptRibbon()
            End If
        End If

    End Sub

    Private Sub ExportToExcel(ByVal wbook As IWorkbook)

        Dim infos As clBoq.RowInfo = GetRowsInfo()
        ' Copies columns 0 to 19 of the active view into the target workbook's active sheet in
        ' four passes: values with number formats, column widths, comments, then formats.
        If wbView.ActiveTabIndex = 0 Then
            'export condensed, excluding optionheaders
            Dim r1 As IRange = wbView.ActiveWorksheet.Cells(0, 0, infos.LastRowInCondensed, 19)
            ' The condensed copy stops at LastRowInCondensed, and the sheet is named for WBS or
            ' BoQ according to the estimate's WBS feature.
            r1.Copy(wbook.ActiveWorksheet.Cells(0, 0, infos.LastRowInCondensed, 19), PasteType.ValuesAndNumberFormats, PasteOperation.None, False, False)
            r1.Copy(wbook.ActiveWorksheet.Cells(0, 0, infos.LastRowInCondensed, 19), PasteType.ColumnWidths, PasteOperation.None, False, False)
            r1.Copy(wbook.ActiveWorksheet.Cells(0, 0, infos.LastRowInCondensed, 19), PasteType.Comments, PasteOperation.None, False, False)
            r1.Copy(wbook.ActiveWorksheet.Cells(0, 0, infos.LastRowInCondensed, 19), PasteType.Formats, PasteOperation.None, False, False)
            wbook.ActiveWorksheet.Name = MelneRia.Utility.SheetName(If(estimate.WBSFeature, My.Resources.Resources.Estimate_Tab_CondensedWBS, My.Resources.Resources.Estimate_Tab_CondensedBoQ))
        Else
            ' The expanded copy runs down to LastRowInExpanded and follows the same four passes
            ' and naming rule as the condensed branch.
            Dim r2 As IRange = wbView.ActiveWorksheet.Cells(0, 0, infos.LastRowInExpanded, 19)
            r2.Copy(wbook.ActiveWorksheet.Cells(0, 0, infos.LastRowInExpanded, 19), PasteType.ValuesAndNumberFormats, PasteOperation.None, False, False)
            r2.Copy(wbook.ActiveWorksheet.Cells(0, 0, infos.LastRowInExpanded, 19), PasteType.ColumnWidths, PasteOperation.None, False, False)
            r2.Copy(wbook.ActiveWorksheet.Cells(0, 0, infos.LastRowInExpanded, 19), PasteType.Comments, PasteOperation.None, False, False)
            r2.Copy(wbook.ActiveWorksheet.Cells(0, 0, infos.LastRowInExpanded, 19), PasteType.Formats, PasteOperation.None, False, False)
            wbook.ActiveWorksheet.Name = MelneRia.Utility.SheetName(If(estimate.WBSFeature, My.Resources.Resources.Estimate_Tab_ExpandedWBS, My.Resources.Resources.Estimate_Tab_ExpandedBoQ))
            wbook.ActiveWorksheet.WindowInfo.DisplayZeros = False       'because all NULL ignored rows contain zeroes, you don't want them to show up
        End If
    End Sub


End Class
End Namespace
