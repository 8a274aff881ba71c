' Fills a time-frame summary worksheet with totals for the current estimate selection: one sheet
' row per material or workforce kind, one column per time-frame position. AdaptTimeFrame first
' fetches the sheet into the shared SumWorksheet and SumValues fields and records StoredType. It
' then narrows a Selection to a whole-estimate, branch or task scope using the tree node tag and
' CondensedValues, and walks the BoQ ancestors to build the header label and a quantity divisor.
' Next it picks one SQL text by scope, SheetId and the set's data type, adds the colour, owner and
' line-range filters, optionally unions a second query over the BASE table, and runs it through a
' parameterised SQLiteDataAdapter. The grouped rows are written from row 4 downward, copying a
' template row for each new kind, and sheet redrawing stays suspended between BeginUpdate and the
' EndUpdate in the Finally block.
Imports System.Data.SQLite
Imports SpreadsheetGear
Imports Microsoft.Office.Interop.Word
Imports System.Drawing.Printing

Namespace Quick_Devis.NET
Partial Public Class frmSummary
    Inherits System.Windows.Forms.Form

    Public Sub AdaptTimeFrame(ByVal type As type, ByVal SetOfFieldInfo As QDAPI.Estimate.SetOfFieldInfo, ByVal TimeFrameSetOfField As String, ByVal SheetId As TimeFrameSheet)
        Dim iRow As Integer
        Dim dMasterQuantity As Double
        ' When no sheet can be created or found, the method returns before StoredType or any other
        ' state changes. SumValues is set to the same worksheet object, so SetText calls through
        ' SumValues and range calls through SumWorksheet act on one sheet.
        SumWorksheet = CreateOrGetTimeFrameSheet(TimeFrameSetOfField, SheetId)
        If SumWorksheet Is Nothing Then Exit Sub
        SumValues = SumWorksheet

        ' Maps a Position value from the query results to a sheet column index. Result rows whose
        ' Position has no entry are skipped when writing, through the ContainsKey test in the
        ' loop.
        Dim dPosToCol = PositionToCols(TimeFrameSetOfField)
        ' -1 means no line range. Both bounds stay -1 unless the request is a Selection made while
        ' WhereAmI(False, False) returns "M", in which case both variables are handed to
        ' GetRowsForSummary. The range is applied only when both bounds end up above -1.
        Dim lLineMin = -1
        Dim lLineMax = -1
        If type = type.Selection And frmEstimate.WhereAmI(False, False) = "M" Then
            frmEstimate.clMinutes.GetRowsForSummary(lLineMin, lLineMax)
        End If

        ' StoredType keeps the requested type, not the resolved btype. It is assigned before the
        ' state checks below, so it changes even when the method then returns.
        StoredType = type
        ' The state string from WhereAmI(True, False) gates the request: "C1" and "C2" accept
        ' every type, "P1" and "P2" refuse Selection, and any other state refuses GanttTask. These
        ' exits happen before any header text is written and before BeginUpdate.
        Dim lState = frmEstimate.WhereAmI(True, False)
        Select Case lState
            Case "C1", "C2"
            Case "P1", "P2"
                If type = type.Selection Then Exit Sub
            Case Else
                If type = type.GanttTask Then Exit Sub
        End Select

        ' btype starts as the requested type and is replaced below when a Selection resolves to
        ' EntireEstimate, Branch or Minute. Every later decision reads btype, not type.
        Dim btype As type = type
        Try
            ' dDivide accumulates the product of the BOQQuantity values along the selected index
            ' and its ancestors. Only EntireEstimate and Branch totals are divided by it when
            ' written.
            Dim dDivide As Double = 1
            ' Default index for the whole estimate: "001" right-padded with zeros to the
            ' 24-character width that BOQHEXINDEX lookups use below.
            Dim sHexIndex As String = "001".PadRight(24, "0"c)
            Dim reader As SQLiteDataReader

            Dim bIsTaskWithMasterQ As Boolean = False
            Dim sBoQLink As String = ""
            Dim sTaskLabel As String = ""
            Dim sDescription As String = ""
            Dim significantPart As String = ""
            ' Resolves a Selection. With no selected tree node, the whole estimate is summarised.
            ' Otherwise the node Tag supplies both the index, from its first 24 characters, and a
            ' row number, from its last 5 characters, used to read CondensedValues.
            If btype = type.Selection Then
                If (frmEstimate.TreeView1.SelectedNode Is Nothing) Or btype = type.EntireEstimate Then
                    btype = type.EntireEstimate
                    sHexIndex = "001".PadRight(24, "0"c)
                Else
                    sHexIndex = Strings.Left(frmEstimate.TreeView1.SelectedNode.Tag, 24)
                    ' CondensedValues rows are offset by 2 from the number stored in the tag, so a
                    ' Tag ending in "00017" reads row 19. iRow stays 0 for requests that are not a
                    ' resolved Selection.
                    iRow = CInt(Strings.Right(frmEstimate.TreeView1.SelectedNode.Tag, 5)) + 2

                    ' An index starting with "001000" is treated as the whole estimate. Otherwise
                    ' column 221 of the row picks Branch when it is 0, and Minute for any other
                    ' value.
                    If sHexIndex.StartsWith("001000") Then
                        btype = type.EntireEstimate
                    ElseIf CondensedValues(iRow, 221).Number = 0 Then
                        btype = type.Branch
                    Else
                        btype = type.Minute
                    End If
                End If
            End If

            ' The BASE table is created here because the second query built below joins it, and
            ' that query only runs when DatabaseOfEstimate is true.
            If Estimate.DatabaseOfEstimate Then
                Estimate.CreateBaseTable()
            End If

            ' Pauses redrawing of the workbook view during the rewrite. The matching EndUpdate
            ' sits in the Finally block, which also runs for every Exit Sub inside this Try.
            WorkbookView1.BeginUpdate()

            ' A Gantt task takes its second header row from the planner's current task id, and
            ' returns if the planner has no current key. It never reaches a query, because the
            ' scope Select Case below has no branch for GanttTask, so only the two header rows are
            ' written for it.
            If btype = type.GanttTask Then
                Dim sCurrentKey As String = frmEstimate.clPlanner.GetCurrentKey()
                sBoQLink = frmEstimate.clPlanner.GetCurrentTaskId()
                If sCurrentKey = "" Then Exit Sub
            Else
                ' When column 223 of the row equals 1, a task header uses Summary_Task2 with the
                ' value read from column 3. Both reads use iRow, which is 0 unless a tree node was
                ' resolved above.
                bIsTaskWithMasterQ = (CondensedValues(iRow, 223).Number = 1)
                dMasterQuantity = CondensedValues(iRow, 3).Number
                ' The mask is cleared with ReturnNone and only DataMemo is switched back on, so
                ' GetTaskInfo is asked for just the memo blob of sHexIndex.
                Dim TaskInfo As New QDAPI.Estimate.TaskInfo
                Dim TaskMask As New QDAPI.Estimate.TaskMask
                TaskMask.ReturnNone()
                TaskMask.DataMemo = True
                TaskInfo.TaskMaskObject = TaskMask
                TaskInfo.UseTaskMask = True
                Estimate.GetTaskInfo(sHexIndex, TaskInfo)
                ' The memo blob is turned into a BoQ task image. When it has a buffer, the first
                ' entry's multi-language description is reduced to one string for the second
                ' header row; without a buffer, sDescription stays empty.
                Dim BoQTaskImage As Ixdaza.CommonApi.BlobManagement.BoQTaskImage = QDAPI.BlobManager.GetBoqTaskImage(TaskInfo.DataMemo)
                If BoQTaskImage.BoQTaskBuffer IsNot Nothing Then
                    sDescription = QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(BoQTaskImage.BoQTaskBuffer(0).Description, "")
                End If
                ' Walks from the selected index up to the root, removing three characters per pass
                ' and padding each prefix to 24 characters to find its BoQ row. Each level longer
                ' than three characters gets a backslash before its label, and the labels are
                ' prepended. Example: significant part "001002005" with labels L1, L2, L3 and
                ' quantities 1, 4, 5 gives sTaskLabel "L1\L2\L3" and dDivide 20. A prefix with no
                ' BoQ row adds neither label nor factor. Each reader is closed before the next
                ' prefix is queried.
                significantPart = QDAPI.Common.SignificantPart(sHexIndex)
                Dim sCurrentPart As String = significantPart
                While Len(sCurrentPart) > 0
                    reader = Estimate.GetReader("SELECT BOQLabel, BOQQuantity FROM BoQ WHERE ProgressStatementItBelongs = " & Estimate.ProgressStatement & " AND BOQHEXINDEX = '" & sCurrentPart.PadRight(24, "0"c) & "'")
                    If reader.HasRows Then
                        reader.Read()
                        sTaskLabel = reader.GetString(reader.GetOrdinal("BOQLabel")) & sTaskLabel
                        dDivide *= reader.GetDouble(reader.GetOrdinal("BOQQuantity"))
                        If Len(sCurrentPart) > 3 Then
                            sTaskLabel = "\" & sTaskLabel
                        End If
                    End If
                    reader.Close()
                    sCurrentPart = sCurrentPart.Substring(0, Len(sCurrentPart) - 3)
                End While
                ' A zero quantity anywhere along the chain makes the product 0. It is reset to 1
                ' so the later division cannot divide by zero, which leaves those totals
                ' undivided.
                If dDivide = 0 Then dDivide = 1
            End If

            ' ajouter la fiche de synthèse à la feuille de calcul
            Dim sGetSumData As String = ""
            ' sGetSumDataMemo only takes part when DatabaseOfEstimate is true. sGetSum is the
            ' final SQL assembled from the two texts after the scope selection.
            Dim sGetSumDataMemo As String = ""
            Dim sGetSum As String = ""

            ' Header decorations: when ColorButton is any button other than btnWhite, its screen
            ' tip is appended to both the task label and the whole-estimate header. A user chosen
            ' beyond the first combo entry is appended in brackets, under the same condition that
            ' later adds the @TaskOwner filter.
            Dim sDescriptionHeader As String = My.Resources.Resources.Summary_FullEstimate
            If ColorButton IsNot btnWhite Then
                sTaskLabel &= " " & ColorButton.ScreenTip.Text
                sDescriptionHeader &= " " & ColorButton.ScreenTip.Text
            End If

            If cmbusers.SelectedIndex <> 0 Then
                sTaskLabel &= " [" & cmbusers.SelectedItem & "]"
                sDescriptionHeader &= " [" & cmbusers.SelectedItem & "]"
            End If

            ' The line range text is added only for a task scope, and only when both bounds were
            ' set through GetRowsForSummary.
            If btype = type.Minute And lLineMin <> -1 And lLineMax <> -1 Then
                sTaskLabel &= String.Format(My.Resources.Resources.FromLineNumberMinToMax, lLineMin, lLineMax)
            End If

            'se renseigner le header
            SumWorksheet.PageSetup.CenterHeader = Estimate.FullPathOnDisk
            ' Row 0 gets the title and row 1 the description, each followed by a line break and a
            ' space so the text spans an extra line. The AutoFit that follows sizes rows 0 and 1
            ' to that text. For the whole estimate, row 1 is emptied.
            Select Case btype
                Case type.EntireEstimate
                    SumValues.SetText(0, 0, sDescriptionHeader & ControlChars.CrLf & " ")
                    SumValues.SetText(1, 0, "")
                Case type.Branch
                    SumValues.SetText(0, 0, String.Format(My.Resources.Resources.Summary_Chapter, sTaskLabel) & ControlChars.CrLf & " ")
                    SumValues.SetText(1, 0, sDescription & ControlChars.CrLf & " ")
                Case type.Minute
                    ' Summary_Task2 also receives the master quantity as its second argument,
                    ' converted with ToString and therefore formatted by the current culture.
                    If bIsTaskWithMasterQ Then
                        SumValues.SetText(0, 0, String.Format(My.Resources.Resources.Summary_Task2, sTaskLabel, dMasterQuantity.ToString) & ControlChars.CrLf & " ")
                    Else
                        SumValues.SetText(0, 0, String.Format(My.Resources.Resources.Summary_Task1, sTaskLabel) & ControlChars.CrLf & " ")
                    End If
                    SumValues.SetText(1, 0, sDescription & ControlChars.CrLf & " ")
                Case type.GanttTask
                    SumValues.SetText(0, 0, String.Format(My.Resources.Resources.Summary_GanttTask) & ControlChars.CrLf & " ")
                    SumValues.SetText(1, 0, sBoQLink & ControlChars.CrLf & " ")
            End Select

            ' taille de la feuille
            SumWorksheet.Cells(0, 0, 1, 0).EntireRow.AutoFit()

            ' The colour tag filters on the ninth character of m.Freefield, since substr is
            ' 1-based in SQLite, with one letter per colour tag; any other tag adds no filter.
            ' This clause is appended to every query built below, both the main ones and the BASE
            ' ones.
            Dim sComplementaryClause As String = ""
            Select Case ColorButton.Tag
                Case "Red"
                    sComplementaryClause = " AND substr(m.Freefield,9,1) = 'R'"
                Case "Purple"
                    sComplementaryClause = " AND substr(m.Freefield,9,1) = 'V'"
                Case "Yellow"
                    sComplementaryClause = " AND substr(m.Freefield,9,1) = 'Y'"
                Case "Green"
                    sComplementaryClause = " AND substr(m.Freefield,9,1) = 'G'"
                Case "Orange"
                    sComplementaryClause = " AND substr(m.Freefield,9,1) = 'O'"
                Case "Blue"
                    sComplementaryClause = " AND substr(m.Freefield,9,1) = 'B'"
                Case "Pink"
                    sComplementaryClause = " AND substr(m.Freefield,9,1) = 'P'"
                Case Else
                    sComplementaryClause = ""
            End Select

            ' The owner filter is active only when a combo entry other than the first is selected,
            ' and @TaskOwner is added under the same condition, so the clause and its parameter
            ' always appear together. A trailing * becomes SQLite's % and switches the test to
            ' LIKE: "AB*" becomes "AB%" and matches every owner starting with AB.
            Dim sLatestUser As String = ""
            If cmbusers.SelectedIndex <> 0 Then
                sLatestUser = CStr(cmbusers.SelectedItem)
                If sLatestUser.EndsWith("*") Then
                    'substitute the wildcard ... with the SQLite wildcard %
                    sLatestUser = sLatestUser.Substring(0, sLatestUser.Length - 1) & "%"
                    sComplementaryClause &= " AND b.BOQTheTaskOwner Like @TaskOwner"
                Else
                    sComplementaryClause &= " AND b.BOQTheTaskOwner = @TaskOwner"
                End If
            End If

            ' Line range filters for the task scope only. The second clause uses the bare
            ' LineNumber column for the main query, and the third qualifies it with the BASE alias
            ' ba for the BASE query. Both bounds are integers concatenated into the SQL text.
            Dim sComplementaryClause2 As String = ""
            Dim sComplementaryClause3 As String = ""
            If lLineMin > -1 And lLineMax > -1 Then
                sComplementaryClause2 = " AND LineNumber >= " & lLineMin & " AND LineNumber <= " & lLineMax
                sComplementaryClause3 = " AND ba.LineNumber >= " & lLineMin & " AND ba.LineNumber <= " & lLineMax
            End If

            ' Quantity factor for the BASE queries. The whole-estimate and branch queries use
            ' BOQInternalQuantity*ba.Quantity, while the task queries use ba.Quantity alone,
            ' matching the main queries, where only the first family multiplies by
            ' BOQInternalQuantity.
            Dim sReplaceWith = "BOQInternalQuantity*ba.Quantity"
            Dim sReplaceWith2 = "ba.Quantity"
            ' Each scope, sheet and data-type combination sets a pair of SQL texts. sGetSumData
            ' reaches Minutes through b.BOQLinkedToParent and keeps rows with linenumber > 0,
            ' while sGetSumDataMemo reaches Minutes through the BASE table ba. Both return
            ' PlannerKindID, Position and a summed Total, which are merged afterwards.
            Select Case btype
                ' such selection criteria are not allowed for complete estimate and for chapter selection
                Case type.EntireEstimate, type.Branch
                    ' For the whole estimate and branches, every sum multiplies by
                    ' BOQInternalQuantity and no line range clause is appended. Sheet kinds other
                    ' than the five listed end the method.
                    Select Case SheetId
                        Case TimeFrameSheet.TotalCost
                            Select Case SetOfFieldInfo.DataType
                                ' Material cost: each detail Value is multiplied by the
                                ' CurrencyRate of the currency joined through d.CurrencyPL, by the
                                ' minute Quantity and by BOQInternalQuantity. Value 3, rate 2,
                                ' Quantity 4 and internal quantity 5 contribute 120.
                                Case QDAPI.Common.EDataType.Materials

                                    sGetSumData = "SELECT PlannerKindID, Position, sum(Value*CurrencyRate*Quantity*BOQInternalQuantity) as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN Currency c ON d.CurrencyPL = c.CurrencyID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND linenumber > 0 AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID " & sComplementaryClause &
                                    " GROUP BY PlannerKindID, Position"

                                    ' BASE counterpart of the query above. It joins Minutes
                                    ' through ba.IDInMinutes rather than BOQLinkedToParent, uses
                                    ' BOQInternalQuantity*ba.Quantity as the quantity factor, and
                                    ' has no linenumber > 0 test.
                                    sGetSumDataMemo = "SELECT PlannerKindID, Position, sum(Value*CurrencyRate*" & sReplaceWith & ") as Total" &
                                        " FROM Boq b" &
                                        " INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex" &
                                        " INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes" &
                                        " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                        " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                        " INNER JOIN Currency c ON d.CurrencyPL = c.CurrencyID" &
                                        " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                        " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                        " AND b.BOQHexIndex like @HexIndexPattern AND ReferenceToInternalArticle = ''" &
                                        " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID " & sComplementaryClause &
                                        " GROUP BY PlannerKindID, Position"

                                ' Cost for day work and workforce. The rate is FixedRateOrFactor
                                ' when NoEscalation = 1, otherwise the TimeFrameRates rate for the
                                ' same kind and position. The second factor is TimePerBasicUnit
                                ' when CostOnly = 0 and CurrencyFactor otherwise, and
                                ' CostPerUnitPL is multiplied in only when CostOnly = 2. The inner
                                ' join to TimeFrameRates drops rows with no rate for their
                                ' position, even when NoEscalation = 1. Value 2, TimeRate 30,
                                ' CostOnly 0, TimePerBasicUnit 1.5, Quantity 4 and internal
                                ' quantity 10 give 3600.
                                Case QDAPI.Common.EDataType.DayWork, QDAPI.Common.EDataType.WorkForce

                                    sGetSumData = "SELECT PlannerKindID, det.Position, sum(Value*CASE WHEN NoEscalation = 1 THEN FixedRateOrFactor ELSE t.TimeRate END*CASE WHEN CostOnly = 0 THEN TimePerBasicUnit ELSE CurrencyFactor END*Quantity*BOQInternalQuantity*CASE WHEN CostOnly = 2 THEN CostPerUnitPL ELSE 1 END) as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " INNER JOIN TimeFrameRates t ON d.SetOfFields = t.SetOfFields AND d.PlannerKindID = t.TimeKindID AND det.Position = t.Position" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND linenumber > 0 AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID " & sComplementaryClause &
                                    " GROUP BY PlannerKindID, det.Position"

                                    ' Same formula with sReplaceWith as the quantity factor. With
                                    ' CostOnly = 2, CurrencyFactor 1, CostPerUnitPL 5, ba.Quantity
                                    ' 4 and the other values above, a row gives 2*30*1*4*10*5 =
                                    ' 12000.
                                    sGetSumDataMemo = "SELECT PlannerKindID, det.Position, sum(Value*CASE WHEN NoEscalation = 1 THEN FixedRateOrFactor ELSE t.TimeRate END*CASE WHEN CostOnly = 0 THEN TimePerBasicUnit ELSE CurrencyFactor END*" & sReplaceWith & "*CASE WHEN CostOnly = 2 THEN CostPerUnitPL ELSE 1 END) as Total" &
                                        " FROM Boq b" &
                                        " INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex" &
                                        " INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes" &
                                        " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                        " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                        " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                        " INNER JOIN TimeFrameRates t ON d.SetOfFields = t.SetOfFields AND d.PlannerKindID = t.TimeKindID AND det.Position = t.Position" &
                                        " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                        " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                        " AND b.BOQHexIndex like @HexIndexPattern AND ReferenceToInternalArticle = ''" &
                                        " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID " & sComplementaryClause &
                                        " GROUP BY PlannerKindID, det.Position"

                                Case Else
                                    Exit Sub
                            End Select

                        ' Time sheet: only day work and workforce sets are summed, as Value times
                        ' TimePerBasicUnit times the quantity factors, with no rate involved.
                        Case TimeFrameSheet.TotalTime

                            Select Case SetOfFieldInfo.DataType
                                ' Day work time joins Workforce but adds no CostOnly test, so rows
                                ' of every CostOnly value are included. The BASE counterpart swaps
                                ' Quantity*BOQInternalQuantity for sReplaceWith.
                                Case QDAPI.Common.EDataType.DayWork
                                    sGetSumData = "SELECT PlannerKindID, det.Position, sum(Value*TimePerBasicUnit*Quantity*BOQInternalQuantity) as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND linenumber > 0 AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID " & sComplementaryClause &
                                    " GROUP BY PlannerKindID, det.Position"

                                    sGetSumDataMemo = "SELECT PlannerKindID, det.Position, sum(Value*TimePerBasicUnit*" & sReplaceWith & ") as Total" &
                                        " FROM Boq b" &
                                        " INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex" &
                                        " INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes" &
                                        " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                        " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                        " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                        " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                        " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                        " AND b.BOQHexIndex like @HexIndexPattern AND ReferenceToInternalArticle = ''" &
                                        " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID " & sComplementaryClause &
                                        " GROUP BY PlannerKindID, det.Position"

                                ' Workforce time is the same product restricted to w.CostOnly = 0.
                                ' Value 2, TimePerBasicUnit 1.5, Quantity 4 and internal quantity
                                ' 10 contribute 120.
                                Case QDAPI.Common.EDataType.WorkForce
                                    'no meaning for dayWork
                                    sGetSumData = "SELECT PlannerKindID, det.Position, sum(Value*TimePerBasicUnit*Quantity*BOQInternalQuantity) as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND linenumber > 0 AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID" &
                                    " AND w.CostOnly = 0 " & sComplementaryClause &
                                    " GROUP BY PlannerKindID, det.Position"

                                    ' BASE counterpart of the workforce time query, keeping the
                                    ' same CostOnly = 0 restriction.
                                    sGetSumDataMemo = "SELECT PlannerKindID, det.Position, sum(Value*TimePerBasicUnit*" & sReplaceWith & ") as Total" &
                                        " FROM Boq b" &
                                        " INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex" &
                                        " INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes" &
                                        " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                        " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                        " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                        " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                        " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                        " AND b.BOQHexIndex like @HexIndexPattern AND ReferenceToInternalArticle = ''" &
                                        " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID" &
                                        " AND w.CostOnly = 0 " & sComplementaryClause &
                                        " GROUP BY PlannerKindID, det.Position"

                                Case Else
                                    ' meaningless !
                                    Exit Sub
                            End Select

                        ' Quantity sheet: only workforce sets with w.CostOnly = 2, summed as Value
                        ' times the fixed or time-frame rate times the quantity factors; neither
                        ' TimePerBasicUnit nor CurrencyFactor enters. Rows still need a
                        ' TimeFrameRates match for their position. Value 2, rate 30, Quantity 4
                        ' and internal quantity 10 give 2400.
                        Case TimeFrameSheet.TotalQuantity

                            Select Case SetOfFieldInfo.DataType
                                Case QDAPI.Common.EDataType.WorkForce
                                    'no meaning for dayWork
                                    sGetSumData = "SELECT PlannerKindID, det.Position, sum(Value*CASE WHEN NoEscalation = 1 THEN FixedRateOrFactor ELSE t.TimeRate END*Quantity*BOQInternalQuantity) as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN TimeFrameRates t ON d.SetOfFields = t.SetOfFields AND d.PlannerKindID = t.TimeKindID AND det.Position = t.Position" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND linenumber > 0 AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID" &
                                    " AND w.CostOnly = 2 " & sComplementaryClause &
                                    " GROUP BY PlannerKindID, det.Position"

                                    ' BASE counterpart of the quantity query, with sReplaceWith
                                    ' and the same CostOnly = 2 restriction.
                                    sGetSumDataMemo = "SELECT PlannerKindID, det.Position, sum(Value*CASE WHEN NoEscalation = 1 THEN FixedRateOrFactor ELSE t.TimeRate END*" & sReplaceWith & ") as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex" &
                                    " INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN TimeFrameRates t ON d.SetOfFields = t.SetOfFields AND d.PlannerKindID = t.TimeKindID AND det.Position = t.Position" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID" &
                                    " AND w.CostOnly = 2 " & sComplementaryClause &
                                    " GROUP BY PlannerKindID, det.Position"

                                Case Else
                                    ' meaningless !
                                    Exit Sub
                            End Select

                        ' Material-cost sheet for workforce sets: rows with CostOnly 1 or 2, Value
                        ' times rate times CurrencyFactor times the quantity factors, and times
                        ' CostPerUnitPL only when CostOnly = 2. Value 2, rate 30, CurrencyFactor
                        ' 1, Quantity 4 and internal quantity 10 give 2400 for CostOnly 1, and
                        ' 12000 with CostPerUnitPL 5 for CostOnly 2.
                        Case TimeFrameSheet.TotalCostForMaterial

                            Select Case SetOfFieldInfo.DataType
                                Case QDAPI.Common.EDataType.WorkForce

                                    sGetSumData = "SELECT PlannerKindID, det.Position, sum(Value*CASE WHEN NoEscalation = 1 THEN FixedRateOrFactor ELSE t.TimeRate END*CurrencyFactor*Quantity*BOQInternalQuantity*CASE WHEN CostOnly = 2 THEN CostPerUnitPL ELSE 1 END) as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN TimeFrameRates t ON d.SetOfFields = t.SetOfFields AND d.PlannerKindID = t.TimeKindID AND det.Position = t.Position" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND linenumber > 0 AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID" &
                                    " AND w.CostOnly IN(1,2) " & sComplementaryClause &
                                    " GROUP BY PlannerKindID, det.Position"

                                    ' BASE counterpart of the material-cost query, keeping
                                    ' CostOnly IN(1,2) and the CostPerUnitPL factor.
                                    sGetSumDataMemo = "SELECT PlannerKindID, det.Position, sum(Value*CASE WHEN NoEscalation = 1 THEN FixedRateOrFactor ELSE t.TimeRate END*CurrencyFactor*" & sReplaceWith & "*CASE WHEN CostOnly = 2 THEN CostPerUnitPL ELSE 1 END) as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex" &
                                    " INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN TimeFrameRates t ON d.SetOfFields = t.SetOfFields AND d.PlannerKindID = t.TimeKindID AND det.Position = t.Position" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID" &
                                    " AND w.CostOnly IN(1,2) " & sComplementaryClause &
                                    " GROUP BY PlannerKindID, det.Position"

                                Case Else
                                    ' meaningless !
                                    Exit Sub
                            End Select

                        ' Workforce-cost sheet: rows with CostOnly = 0 only, Value times rate
                        ' times TimePerBasicUnit times the quantity factors. This equals the
                        ' CostOnly = 0 share of the general cost query above.
                        Case TimeFrameSheet.TotalCostForWorkForce

                            Select Case SetOfFieldInfo.DataType
                                Case QDAPI.Common.EDataType.WorkForce

                                    sGetSumData = "SELECT PlannerKindID, det.Position, sum(Value*CASE WHEN NoEscalation = 1 THEN FixedRateOrFactor ELSE t.TimeRate END*TimePerBasicUnit*Quantity*BOQInternalQuantity) as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN TimeFrameRates t ON d.SetOfFields = t.SetOfFields AND d.PlannerKindID = t.TimeKindID AND det.Position = t.Position" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND linenumber > 0 AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID" &
                                    " AND w.CostOnly = 0 " & sComplementaryClause &
                                    " GROUP BY PlannerKindID, det.Position"

                                    ' BASE counterpart of the workforce-cost query with
                                    ' sReplaceWith as the quantity factor.
                                    sGetSumDataMemo = "SELECT PlannerKindID, det.Position, sum(Value*CASE WHEN NoEscalation = 1 THEN FixedRateOrFactor ELSE t.TimeRate END*TimePerBasicUnit*" & sReplaceWith & ") as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex" &
                                    " INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN TimeFrameRates t ON d.SetOfFields = t.SetOfFields AND d.PlannerKindID = t.TimeKindID AND det.Position = t.Position" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID" &
                                    " AND w.CostOnly = 0 " & sComplementaryClause &
                                    " GROUP BY PlannerKindID, det.Position"

                                Case Else
                                    ' meaningless !
                                    Exit Sub
                            End Select

                        ' Any other sheet kind has no query for this scope, so the method ends
                        ' after the header.
                        Case Else
                            Exit Sub
                    End Select
                ' %%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%  Synthesis of Tasks
                Case type.Minute
                    ' Task scope: the same formulas as above without BOQInternalQuantity, with the
                    ' optional line range clauses appended. The BASE queries use ba.Quantity as
                    ' the only quantity factor and the ba.LineNumber range, and do not test
                    ' ReferenceToInternalArticle.
                    Select Case SheetId
                        Case TimeFrameSheet.TotalCost
                            Select Case SetOfFieldInfo.DataType
                                Case QDAPI.Common.EDataType.Materials

                                    ' Material cost for a task: Value times currency rate times
                                    ' Quantity. Value 3, rate 2 and Quantity 4 give 24.
                                    sGetSumData = "SELECT PlannerKindID, Position, sum(Value*CurrencyRate*Quantity) as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN Currency c ON d.CurrencyPL = c.CurrencyID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND linenumber > 0 AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID " & sComplementaryClause & sComplementaryClause2 &
                                    " GROUP BY PlannerKindID, Position"

                                    ' BASE counterpart: ba.Quantity replaces Quantity, and the
                                    ' optional range is sComplementaryClause3.
                                    sGetSumDataMemo = "SELECT PlannerKindID, Position, sum(Value*CurrencyRate*" & sReplaceWith2 & ") as Total" &
                                        " FROM Boq b" &
                                        " INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex" &
                                        " INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes" &
                                        " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                        " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                        " INNER JOIN Currency c ON d.CurrencyPL = c.CurrencyID" &
                                        " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                        " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                        " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                        " AND b.BOQHexIndex like @HexIndexPattern" &
                                        " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID " & sComplementaryClause & sComplementaryClause3 &
                                        " GROUP BY PlannerKindID, Position"

                                ' Day work and workforce cost for a task, following the same rate
                                ' and CostOnly rules as the whole-estimate version. Value 2,
                                ' TimeRate 30, CostOnly 0, TimePerBasicUnit 1.5 and Quantity 4
                                ' give 360.
                                Case QDAPI.Common.EDataType.DayWork, QDAPI.Common.EDataType.WorkForce

                                    sGetSumData = "SELECT PlannerKindID, det.Position, sum(Value*CASE WHEN NoEscalation = 1 THEN FixedRateOrFactor ELSE t.TimeRate END*CASE WHEN CostOnly = 0 THEN TimePerBasicUnit ELSE CurrencyFactor END*Quantity*CASE WHEN CostOnly = 2 THEN CostPerUnitPL ELSE 1 END) as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " INNER JOIN TimeFrameRates t ON d.SetOfFields = t.SetOfFields AND d.PlannerKindID = t.TimeKindID AND det.Position = t.Position" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND linenumber > 0 AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID " & sComplementaryClause & sComplementaryClause2 &
                                    " GROUP BY PlannerKindID, det.Position"

                                    ' BASE counterpart of the task cost query, using ba.Quantity
                                    ' and the ba.LineNumber range.
                                    sGetSumDataMemo = "SELECT PlannerKindID, det.Position, sum(Value*CASE WHEN NoEscalation = 1 THEN FixedRateOrFactor ELSE t.TimeRate END*CASE WHEN CostOnly = 0 THEN TimePerBasicUnit ELSE CurrencyFactor END*" & sReplaceWith2 & "*CASE WHEN CostOnly = 2 THEN CostPerUnitPL ELSE 1 END) as Total" &
                                            " FROM Boq b" &
                                            " INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex" &
                                            " INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes" &
                                            " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                            " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                            " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                            " INNER JOIN TimeFrameRates t ON d.SetOfFields = t.SetOfFields AND d.PlannerKindID = t.TimeKindID AND det.Position = t.Position" &
                                            " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                            " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                            " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                            " AND b.BOQHexIndex like @HexIndexPattern" &
                                            " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID " & sComplementaryClause & sComplementaryClause3 &
                                            " GROUP BY PlannerKindID, det.Position"

                            End Select

                        ' Time sheet for a task: the whole-estimate time measures without the
                        ' BOQInternalQuantity factor.
                        Case TimeFrameSheet.TotalTime

                            Select Case SetOfFieldInfo.DataType
                                Case QDAPI.Common.EDataType.DayWork
                                    ' Day work time for a task: Value 2, TimePerBasicUnit 1.5 and
                                    ' Quantity 4 give 12 for a row, whatever its CostOnly value.
                                    sGetSumData = "SELECT PlannerKindID, det.Position, sum(Value*TimePerBasicUnit*Quantity) as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND linenumber > 0 AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID " & sComplementaryClause & sComplementaryClause2 &
                                    " GROUP BY PlannerKindID, det.Position"

                                    ' BASE counterpart, with ba.Quantity as the only quantity
                                    ' factor and the optional ba.LineNumber range.
                                    sGetSumDataMemo = "SELECT PlannerKindID, det.Position, sum(Value*TimePerBasicUnit*" & sReplaceWith2 & ") as Total" &
                                            " FROM Boq b" &
                                            " INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex" &
                                            " INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes" &
                                            " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                            " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                            " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                            " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                            " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                            " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                            " AND b.BOQHexIndex like @HexIndexPattern" &
                                            " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID " & sComplementaryClause & sComplementaryClause3 &
                                            " GROUP BY PlannerKindID, det.Position"

                                ' Workforce time for a task keeps only CostOnly = 0 rows, in both
                                ' the main and BASE queries.
                                Case QDAPI.Common.EDataType.WorkForce
                                    'no meaning for dayWork
                                    sGetSumData = "SELECT PlannerKindID, det.Position, sum(Value*TimePerBasicUnit*Quantity) as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND linenumber > 0 AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID" &
                                    " AND w.CostOnly = 0 " & sComplementaryClause & sComplementaryClause2 &
                                    " GROUP BY PlannerKindID, det.Position"

                                    sGetSumDataMemo = "SELECT PlannerKindID, det.Position, sum(Value*TimePerBasicUnit*" & sReplaceWith2 & ") as Total" &
                                            " FROM Boq b" &
                                            " INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex" &
                                            " INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes" &
                                            " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                            " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                            " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                            " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                            " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                            " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                            " AND b.BOQHexIndex like @HexIndexPattern" &
                                            " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID" &
                                            " AND w.CostOnly = 0 " & sComplementaryClause & sComplementaryClause3 &
                                            " GROUP BY PlannerKindID, det.Position"

                                Case Else
                                    ' meaningless !
                                    Exit Sub
                            End Select

                        ' Quantity sheet for a task: workforce rows with CostOnly = 2, Value times
                        ' rate times Quantity. Value 2, rate 30 and Quantity 4 give 240.
                        Case TimeFrameSheet.TotalQuantity

                            Select Case SetOfFieldInfo.DataType
                                Case QDAPI.Common.EDataType.WorkForce
                                    'no meaning for dayWork
                                    sGetSumData = "SELECT PlannerKindID, det.Position, sum(Value*CASE WHEN NoEscalation = 1 THEN FixedRateOrFactor ELSE t.TimeRate END*Quantity) as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN TimeFrameRates t ON d.SetOfFields = t.SetOfFields AND d.PlannerKindID = t.TimeKindID AND det.Position = t.Position" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND linenumber > 0 AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID" &
                                    " AND w.CostOnly = 2 " & sComplementaryClause & sComplementaryClause2 &
                                    " GROUP BY PlannerKindID, det.Position"

                                    ' BASE counterpart of the task quantity query, with
                                    ' ba.Quantity in place of Quantity.
                                    sGetSumDataMemo = "SELECT PlannerKindID, det.Position, sum(Value*CASE WHEN NoEscalation = 1 THEN FixedRateOrFactor ELSE t.TimeRate END*" & sReplaceWith2 & ") as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex" &
                                    " INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN TimeFrameRates t ON d.SetOfFields = t.SetOfFields AND d.PlannerKindID = t.TimeKindID AND det.Position = t.Position" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID" &
                                    " AND w.CostOnly = 2 " & sComplementaryClause & sComplementaryClause3 &
                                    " GROUP BY PlannerKindID, det.Position"

                                Case Else
                                    ' meaningless !
                                    Exit Sub
                            End Select

                        ' Material-cost sheet for a task: CostOnly 1 or 2 rows. Value 2, rate 30,
                        ' CurrencyFactor 1 and Quantity 4 give 240, or 1200 with CostPerUnitPL 5
                        ' when CostOnly = 2.
                        Case TimeFrameSheet.TotalCostForMaterial

                            Select Case SetOfFieldInfo.DataType
                                Case QDAPI.Common.EDataType.WorkForce

                                    sGetSumData = "SELECT PlannerKindID, det.Position, sum(Value*CASE WHEN NoEscalation = 1 THEN FixedRateOrFactor ELSE t.TimeRate END*CurrencyFactor*Quantity*CASE WHEN CostOnly = 2 THEN CostPerUnitPL ELSE 1 END) as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN TimeFrameRates t ON d.SetOfFields = t.SetOfFields AND d.PlannerKindID = t.TimeKindID AND det.Position = t.Position" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND linenumber > 0 AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID" &
                                    " AND w.CostOnly IN(1,2) " & sComplementaryClause & sComplementaryClause2 &
                                    " GROUP BY PlannerKindID, det.Position"

                                    ' BASE counterpart of the task material-cost query, keeping
                                    ' CostOnly IN(1,2).
                                    sGetSumDataMemo = "SELECT PlannerKindID, det.Position, sum(Value*CASE WHEN NoEscalation = 1 THEN FixedRateOrFactor ELSE t.TimeRate END*CurrencyFactor*" & sReplaceWith2 & "*CASE WHEN CostOnly = 2 THEN CostPerUnitPL ELSE 1 END) as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex" &
                                    " INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN TimeFrameRates t ON d.SetOfFields = t.SetOfFields AND d.PlannerKindID = t.TimeKindID AND det.Position = t.Position" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID" &
                                    " AND w.CostOnly IN(1,2) " & sComplementaryClause & sComplementaryClause3 &
                                    " GROUP BY PlannerKindID, det.Position"

                                Case Else
                                    ' meaningless !
                                    Exit Sub
                            End Select

                        ' Workforce-cost sheet for a task: CostOnly = 0 rows. Value 2, rate 30,
                        ' TimePerBasicUnit 1.5 and Quantity 4 give 360.
                        Case TimeFrameSheet.TotalCostForWorkForce

                            Select Case SetOfFieldInfo.DataType
                                Case QDAPI.Common.EDataType.WorkForce

                                    sGetSumData = "SELECT PlannerKindID, det.Position, sum(Value*CASE WHEN NoEscalation = 1 THEN FixedRateOrFactor ELSE t.TimeRate END*TimePerBasicUnit*Quantity) as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN TimeFrameRates t ON d.SetOfFields = t.SetOfFields AND d.PlannerKindID = t.TimeKindID AND det.Position = t.Position" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern AND linenumber > 0 AND ReferenceToInternalArticle = ''" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID" &
                                    " AND w.CostOnly = 0 " & sComplementaryClause & sComplementaryClause2 &
                                    " GROUP BY PlannerKindID, det.Position"

                                    ' BASE counterpart of the task workforce-cost query with
                                    ' ba.Quantity and the ba.LineNumber range.
                                    sGetSumDataMemo = "SELECT PlannerKindID, det.Position, sum(Value*CASE WHEN NoEscalation = 1 THEN FixedRateOrFactor ELSE t.TimeRate END*TimePerBasicUnit*" & sReplaceWith2 & ") as Total" &
                                    " FROM Boq b" &
                                    " INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex" &
                                    " INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes" &
                                    " INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes" &
                                    " INNER JOIN DataMinutesPLDetail det ON m.RowID = det.IDInMinutes" &
                                    " INNER JOIN TimeFrameRates t ON d.SetOfFields = t.SetOfFields AND d.PlannerKindID = t.TimeKindID AND det.Position = t.Position" &
                                    " INNER JOIN Workforce w ON d.SetOfFields = w.SetOfFields AND d.PLannerKIndID = w.TimeKindID" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND b.BOQHexIndex like @HexIndexPattern" &
                                    " AND d.SetOfFields = @SetOfFields AND det.ColumnID = @ColumnID" &
                                    " AND w.CostOnly = 0 " & sComplementaryClause & sComplementaryClause3 &
                                    " GROUP BY PlannerKindID, det.Position"

                                Case Else
                                    ' meaningless !
                                    Exit Sub
                            End Select

                        ' Other sheet kinds end the method for a task as well, after the header
                        ' has been written.
                        Case Else
                            Exit Sub
                    End Select
                Case Else
                    ' No time-frame query exists for this selection, so the sheet is left as it is.
                    Exit Sub
            End Select

            ' With an estimate database, the main and BASE results are stacked with UNION ALL and
            ' summed again per PlannerKindID and Position, so a pair found by both queries yields
            ' one row whose Total is their sum. Otherwise only the main query is wrapped. ORDER BY
            ' PlannerKindID keeps each kind's rows together, which the writing loop relies on to
            ' start a new sheet row only when the kind changes.
            If Estimate.DatabaseOfEstimate Then
                sGetSum = "SELECT PlannerKindID, Position, SUM(Total) as Total FROM ( " _
                    & sGetSumData _
                    & " UNION ALL " _
                    & sGetSumDataMemo _
                    & ") GROUP BY PlannerKindID, Position ORDER BY PlannerKindID, Position"
            Else
                sGetSum = "SELECT PlannerKindID, Position, SUM(Total) as Total FROM ( " _
                    & sGetSumData _
                    & ") GROUP BY PlannerKindID, Position ORDER BY PlannerKindID, Position"
            End If

            'clearing the Summary Sheet
            If SumWorksheet.UsedRange.RowCount > 7 Then
                ' Shrinks the sheet back to its template. With a used range of R rows, rows 5 to
                ' R-3 are deleted, so the first five rows and the last two remain. For R = 12,
                ' rows 5 through 9 go and 7 rows are left; with 7 rows or fewer, nothing is
                ' deleted.
                SumWorksheet.Cells(5, 0, 5 + SumWorksheet.UsedRange.RowCount - 8, 0).EntireRow.Delete()
            End If
            ' Rows 4 and 5 are unhidden, since a run hides the row after the last written kind.
            ' Their cells without formulas are then emptied, so the template formulas stay in
            ' place for the new values.
            SumWorksheet.Cells(4, 0, 5, 0).EntireRow.Hidden = False
            For i = 4 To 5
                For j = 0 To SumWorksheet.UsedRange.ColumnCount - 1
                    If Not SumWorksheet.Cells(i, j).HasFormula Then SumWorksheet.Cells(i, j).ClearContents()
                Next
            Next
            ' The adapter runs the combined SQL on the estimate connection. @ColumnID is the set
            ' name followed by "_InputPerUnitPeriods", so set "S1" looks for the column ID
            ' "S1_InputPerUnitPeriods".
            Dim DtGrdSummary As New DataTable
            Dim DaDaAdapter As New SQLiteDataAdapter(sGetSum, Estimate.EstimateConnection)
            DaDaAdapter.SelectCommand.Parameters.AddWithValue("@SetOfFields", TimeFrameSetOfField)
            DaDaAdapter.SelectCommand.Parameters.AddWithValue("@ColumnID", TimeFrameSetOfField & "_InputPerUnitPeriods")
            ' @HexIndexPattern is the significant part followed by %, so LIKE matches every BoQ
            ' index beginning with it: the selected index and every longer index under it.
            DaDaAdapter.SelectCommand.Parameters.AddWithValue("@HexIndexPattern", significantPart & "%")
            If cmbusers.SelectedIndex <> 0 Then
                DaDaAdapter.SelectCommand.Parameters.AddWithValue("@TaskOwner", sLatestUser)
            End If
            DaDaAdapter.Fill(DtGrdSummary)

            'lign to insert values
            Dim lLign As Object = 4
            Estimate.Initialize(False)

            ' lecture Devis existant in given synthetic form

            Dim DtDataEstimate As New DataTable
            Dim DaEstimateTable As SQLiteDataAdapter = Nothing
            ' Name lookup for the rows: materials come from Material, and day work or workforce
            ' from Workforce. Both are aliased to PlannerKindID and FullName so the loop reads one
            ' shape.
            Select Case SetOfFieldInfo.DataType
                Case QDAPI.Common.EDataType.Materials
                    DaEstimateTable = New SQLiteDataAdapter("Select MaterialKindID as PlannerKindID, FullNameMT as FullName from Material Where SetOfFields = @SetOfFields", Estimate.EstimateConnection)
                Case QDAPI.Common.EDataType.DayWork, QDAPI.Common.EDataType.WorkForce
                    DaEstimateTable = New SQLiteDataAdapter("Select TimeKindID as PlannerKindID, FullNameWF as FullName from Workforce Where SetOfFields = @SetOfFields", Estimate.EstimateConnection)
            End Select
            DaEstimateTable.SelectCommand.Parameters.AddWithValue("@SetOfFields", TimeFrameSetOfField)
            DaEstimateTable.Fill(DtDataEstimate)

            ' The kind ID becomes the primary key so that Rows.Find can look names up. Setting it
            ' requires the kind IDs of a set to be unique among the fetched rows.
            Dim Pkey(0) As DataColumn
            Pkey(0) = DtDataEstimate.Columns("PlannerKindID")
            DtDataEstimate.PrimaryKey = Pkey

            ' Without any kinds for the set, nothing is written, and the cleared rows 4 and 5 stay
            ' visible.
            If DtDataEstimate.Rows.Count = 0 Then Exit Sub

            ' sPlannerKindID holds the kind whose sheet row is current. Empty means no row has
            ' been used yet, so the first kind writes straight into row 4.
            Dim sPlannerKindID As String = ""
            ' insertion des données dans la feuille de calcul
            For iIndex As Integer = 0 To DtGrdSummary.Rows.Count - 1
                Dim DrRowTotal As DataRow = DtGrdSummary.Rows(iIndex)
                ' Rows with a null or empty kind are skipped and do not start a new sheet row.
                If IsDBNull(DrRowTotal.Item("PlannerKindID")) Then Continue For
                Dim sGroupID As String = DrRowTotal.Item("PlannerKindID")
                If sGroupID = "" Then Continue For
                ' A new kind after the first opens a new sheet row. A blank row is inserted under
                ' the current one, the row below it (the template, pushed down) is copied into it
                ' to carry formulas and formats, and lLign moves onto it. With kinds A, B and C,
                ' the data lands on rows 4, 5 and 6, and the template ends on row 7.
                If sGroupID <> sPlannerKindID Then
                    ' si un premier materiau ou main d'oeuvre a déjà été renseigné dans la feuille Total il convient de le déposer à la ligne suivante
                    If sPlannerKindID <> "" Then
                        ' dédoublonement de la ligne à traiter pour conserver les formules
                        SumWorksheet.Cells(lLign + 1, 0).EntireRow.Insert()
                        SumWorksheet.Cells(lLign + 2, 0).EntireRow.Copy(SumWorksheet.Cells(lLign + 1, 0).EntireRow)
                        lLign += 1
                    End If

                    ' Writes the kind's full name, or the raw ID in brackets when the kind is
                    ' missing from the lookup or its name is empty.
                    Dim Drmaterial As DataRow = DtDataEstimate.Rows.Find(sGroupID)
                    If Not Drmaterial Is Nothing AndAlso (Drmaterial.Item("FullName") <> "") Then
                        SumValues.SetText(lLign, 0, Drmaterial.Item("FullName").ToString)
                    Else
                        SumValues.SetText(lLign, 0, "[" & sGroupID & "]")
                    End If
                    sPlannerKindID = sGroupID

                End If

                ' Each result row fills one cell in the current kind's row. The column comes from
                ' PositionToCols, and positions with no column are ignored.
                Dim Position As Integer = CInt(DrRowTotal.Item("Position"))

                If dPosToCol.ContainsKey(Position) Then
                    ' Whole-estimate and branch totals are divided by the ancestor quantity
                    ' product, so a total of 3600 with dDivide 20 is written as 180. Task totals
                    ' are written unchanged.
                    Select Case btype
                        Case type.EntireEstimate, type.Branch
                            SetNumberInSheet(lLign, dPosToCol(Position), CDbl(DrRowTotal.Item("Total") / dDivide))
                        Case Else
                            SetNumberInSheet(lLign, dPosToCol(Position), CDbl(DrRowTotal.Item("Total")))
                    End Select
                End If
            Next

            ' The row after the last written kind holds the template copy and is hidden; with
            ' kinds A, B and C, that is row 7.
            SumWorksheet.Cells(lLign + 1, 0).EntireRow.Hidden = True

        Catch ex As Exception
            ' Any exception from the queries or sheet updates is reported through MyError and not
            ' rethrown.
            MyError(ex, True)
        Finally
            ' Runs on every path out of the Try, including the early Exit Sub statements, so view
            ' updating resumes after each rewrite.
            WorkbookView1.EndUpdate()
        End Try

    End Sub

End Class
End Namespace
