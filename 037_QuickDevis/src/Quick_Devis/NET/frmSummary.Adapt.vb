' Rebuilds the summary worksheet for the whole estimate, a bill-of-quantities branch, one task's
' minutes, or a Gantt task, depending on the requested type and the current tree selection. Adapt
' first settles the scope. It reads BoQ labels and quantities to build the sheet title and a
' divisor, then assembles SQLite queries that total material, planner and workforce lines.
' Base-table and out-of-Gantt variants are unioned in when the estimate's flags call for them.
' Rows go to the sheet through the shared RowInGrid cursor, InsertHeader and SetNumberInSheet,
' followed by totals of custom numeric columns read from views that estimate.CreateMinutesView
' creates. After the sheet update ends, AdaptTimeFrame runs for each planner set of fields unless
' the scope is a Gantt task.
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear
Imports QDAPI
Imports System.ComponentModel
Imports System.Data.SQLite
Imports Ixdaza.CommonApi

Namespace Quick_Devis.NET
Partial Public Class frmSummary
    Inherits System.Windows.Forms.Form

#Region "Public subs and functions"
    ''' <summary>
    ''' Entry point that refills SumWbook's first worksheet. The type argument is only a request: a
    ''' Selection request is turned into EntireEstimate, Branch or Minute below from the tree node,
    ''' while StoredType keeps the requested value. The active sheet is captured first and selected
    ''' again at the very end, after the time-frame sheets have also been refreshed.
    ''' </summary>
    Public Sub Adapt(type As type)
        Dim Sht As SpreadsheetGear.ISheet = Nothing
        ' SumWorksheet and SumValues refer to the same first worksheet. Text and numbers go
        ' through SumValues, and formatting and borders go through SumWorksheet.
        SumWorksheet = SumWbook.Worksheets(0)
        Sht = SumWbook.ActiveSheet
        SumValues = SumWorksheet
        ' A value of -1 means no line range. The range stays at -1 unless GetRowsForSummary
        ' supplies both ends, and the later filters and the title suffix check for -1 before using
        ' it.
        Dim indexofTotalrowMin As Integer = -1
        Dim indexOfTotalRowMax As Integer = -1
        ' The minute row range is asked for only when a Selection is requested while
        ' WhereAmI(False, False) reports "M". In every other context both indexes keep -1, and the
        ' summary covers whole tasks.
        If type = type.Selection And frmEstimate.WhereAmI(False, False) = "M" Then
            frmEstimate.clMinutes.GetRowsForSummary(indexofTotalrowMin, indexOfTotalRowMax)
        End If
        ' StoredType is written before the context checks below. It therefore records the request
        ' even when one of the following Exit Sub statements leaves without touching the sheet.
        StoredType = type
        ' Contexts C1 and C2 accept every type. P1, P2 and PRC refuse a Selection request, and
        ' every other context refuses a GanttTask request. None of these exits reaches
        ' BeginUpdate, so no update needs to be closed.
        Select Case frmEstimate.WhereAmI(True)

            Case "C1", "C2"


            Case "P1", "P2", "PRC"
                If type = type.Selection Then Exit Sub

            Case Else
                If type = type.GanttTask Then Exit Sub

        End Select
        ' tempType starts as the requested type and is narrowed from the selected tree node when a
        ' Selection was requested. Every later query, title and division choice switches on
        ' tempType, not on the argument.
        Dim tempType As New type
        Dim DivideBy As Double
        tempType = type
        Try
            ' DivideBy is the product of BoQ quantities found along the selected code. Branch and
            ' whole-estimate figures are divided by it before display, and it stays 1 for Gantt
            ' tasks.
            DivideBy = 1
            Dim codebloktoselect As String = "001"
            ' The default code is "001" padded with zeros to 24 characters, the fixed width used
            ' for BoQ hex indexes throughout this method.
            codebloktoselect = codebloktoselect.PadRight(24, "0")

            Dim reader As SQLiteDataReader
            Dim worktask As Boolean = False
            Dim lineinMinutes As Integer, quantityinparent As Double
            Dim descriptionartice As String = ""
            Dim typology As String = ""
            Dim barcode As String = ""
            Dim descriptionbaq As String = ""
            Dim significantname As String = ""

            If tempType = type.Selection Then
                ' With no node selected, the whole estimate is summarised from the default
                ' 24-character code, and lineinMinutes keeps 0.
                If frmEstimate.TreeView1.SelectedNode Is Nothing Or tempType = type.EntireEstimate Then
                    tempType = type.EntireEstimate
                    codebloktoselect = "001"
                    codebloktoselect = codebloktoselect.PadRight(24, "0")
                Else
                    ' The node tag carries the 24-character BoQ code in its first 24 characters
                    ' and a 5-digit number in its last 5 characters. For example, a tag ending in
                    ' "00015" gives lineinMinutes = 15 + 2 = 17, the row read from
                    ' CondensedValues.
                    codebloktoselect = Strings.Left(frmEstimate.TreeView1.SelectedNode.Tag, 24)
                    lineinMinutes = CInt(Strings.Right(frmEstimate.TreeView1.SelectedNode.Tag, 5)) + 2
                    ' A selected code starting with "001000" is summarised as the whole estimate.
                    ' Any other code becomes Branch when column 221 of its CondensedValues row is
                    ' 0, and Minute otherwise.
                    If codebloktoselect.StartsWith("001000") Then
                        tempType = type.EntireEstimate
                    Else
                        If CondensedValues(lineinMinutes, 221).Number = 0 Then
                            tempType = type.Branch
                        Else
                            tempType = type.Minute
                        End If
                    End If
                End If
            End If
            ' When the estimate keeps a base database, the base table is set up here before any
            ' query runs. The ForBA queries that join the BASE table are combined into the final
            ' SQL only under this same flag.
            If estimate.DatabaseOfEstimate Then
                estimate.CreateBaseTable()
            End If
            ' Sheet updates are suspended from here on. The Finally block always calls EndUpdate,
            ' including after the Exit Sub for an empty Gantt key and after any exception caught
            ' by MyError.
            WorkbookView1.BeginUpdate()

            If tempType = type.GanttTask Then
                ' For a Gantt task, the planner's current key selects the rows (through KeyInGantt
                ' or BoQKeyInGantt), and the task id is only shown as the second title line. An
                ' empty key ends the method with the sheet untouched apart from the update
                ' bracket.
                descriptionartice = frmEstimate.clPlanner.GetCurrentKey
                typology = frmEstimate.clPlanner.GetCurrentTaskId()
                If descriptionartice = "" Then Exit Sub
                ' Single quotes are doubled because descriptionartice is pasted directly inside
                ' quoted SQL literals in every Gantt query below.
                descriptionartice = descriptionartice.Replace("'", "''")
            Else
                ' Both values come from the same CondensedValues row found from the tag. worktask
                ' chooses between the two task title formats, and quantityinparent is shown only
                ' in the Summary_Task2 title.
                worktask = CondensedValues(lineinMinutes, 223).Number = 1
                quantityinparent = CondensedValues(lineinMinutes, 3).Number

                Dim taskinfo As New QDAPI.Estimate.TaskInfo
                Dim taskmask As New QDAPI.Estimate.TaskMask
                ' The mask is cleared first and only DataMemo is enabled, so GetTaskInfo fills
                ' just the memo blob. That blob is then decoded into a BoQ task image for its
                ' description.
                taskmask.ReturnNone()
                taskmask.DataMemo = True
                taskinfo.TaskMaskObject = taskmask
                taskinfo.UseTaskMask = True
                estimate.GetTaskInfo(codebloktoselect, taskinfo)
                Dim tempBoQ As Ixdaza.CommonApi.BlobManagement.BoQTaskImage = QDAPI.BlobManager.GetBoqTaskImage(taskinfo.DataMemo)
                ' The description is taken from the first buffer entry, localised from its
                ' multi-language text. With no buffer, descriptionbaq stays empty, and the Branch
                ' or Minute title shows an empty second line.
                If tempBoQ.BoQTaskBuffer IsNot Nothing Then
                    descriptionbaq = LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(tempBoQ.BoQTaskBuffer(0).Description)
                End If
                significantname = Common.SignificantPart(codebloktoselect)
                Dim boqtoparse As String = significantname
                ' The loop walks from the selected code up to the root by dropping 3 characters
                ' per pass. For "001004002" it queries "001004002", "001004" and "001", each
                ' padded to 24. With labels A, B and C on those levels, barcode becomes "\C", then
                ' "\B\C", then "A\B\C". The backslash is omitted only at the 3-character root.
                ' Levels with no BoQ row add nothing, and the reader is closed on every pass.
                Do Until Strings.Len(boqtoparse) = 0
                    reader = estimate.GetReader("SELECT BOQLabel, BOQQuantity FROM BoQ WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BOQHEXINDEX = '" & boqtoparse.PadRight(24, "0") & "'")
                    If reader.HasRows Then
                        reader.Read()
                        barcode = reader.GetString(reader.GetOrdinal("BOQLabel")) & barcode
                        ' DivideBy multiplies the quantities of every level found. Level
                        ' quantities 2, 3 and 5 give 30, so a branch total of 600 from the
                        ' BOQInternalQuantity-weighted queries is shown as 20.
                        DivideBy = DivideBy * reader.GetDouble(reader.GetOrdinal("BOQQuantity"))
                        If Strings.Len(boqtoparse) > 3 Then
                            barcode = "\" & barcode
                        End If
                    End If
                    boqtoparse = boqtoparse.Substring(0, Strings.Len(boqtoparse) - 3)
                    reader.Close()
                Loop
                ' A zero quantity anywhere on the path would make the product 0. In that case the
                ' divisor falls back to 1, and the figures are shown undivided instead of as
                ' division by zero.
                If DivideBy = 0 Then DivideBy = 1
            End If

            ' Each query kind has up to four variants. The plain variant reads minute lines, ForBA
            ' reads lines through the BASE table, and the OutOfGantt pair reads lines without a
            ' Gantt allocation. Variants not built for the current scope keep an empty string and
            ' are left out when the queries are combined below.
            Dim sqlCommandForMT As String = ""
            Dim sqlCommandForPL As String = ""
            Dim sqlCommandForWF As String = ""
            Dim sqlCommandForPLWF As String = ""
            Dim sqlCommandForMTForBA As String = ""
            Dim sqlCommandForPLForBA As String = ""
            Dim sqlCommandForWFForBA As String = ""
            Dim sqlCommandForPLWFForBA As String = ""
            Dim sqlCommandForMTOutOfGantt As String = ""
            Dim sqlCommandForMTForBAOutOfGantt As String = ""
            Dim sqlCommandForWFOutOfGantt As String = ""
            Dim sqlCommandForWFForBAOutOfGantt As String = ""
            Dim sqlCommandForPLOutOfGantt As String = ""
            Dim sqlCommandForPLForBAOutOfGantt As String = ""
            Dim sqlCommandForPLWFOutOfGantt As String = ""
            Dim sqlCommandForPLWFForBAOutOfGantt As String = ""

            Dim FullTitleForSheet As String = My.Resources.Summary_FullEstimate

            ' When a colour filter other than white is active, its screen-tip text is appended to
            ' both the chapter/task label and the full-estimate title. The matching SQL condition
            ' is built from ColorButton.Tag further down.
            If ColorButton IsNot btnWhite Then
                barcode = barcode & " " & ColorButton.ScreenTip.Text
                FullTitleForSheet = FullTitleForSheet & " " & ColorButton.ScreenTip.Text
            End If
            ' Index 0 of cmbusers means no owner filter. Any other selection is shown in brackets
            ' in the titles and also becomes a BOQTheTaskOwner condition below.
            If cmbusers.SelectedIndex <> 0 Then
                barcode = barcode & (" [" & cmbusers.SelectedItem & "]")
                FullTitleForSheet = FullTitleForSheet & (" [" & cmbusers.SelectedItem & "]")
            End If
            ' The line range is appended to the task label only for Minute scope, and only when
            ' both ends were supplied.
            If tempType = type.Minute And indexofTotalrowMin <> -1 And indexOfTotalRowMax <> -1 Then barcode = barcode & String.Format(My.Resources.FromLineNumberMinToMax, indexofTotalrowMin, indexOfTotalRowMax)

            ' RowInGrid is the form-level cursor for the next sheet row. It is reset so the
            ' rebuild starts at the top. Every block below writes at the cursor and then advances
            ' it, and the final hiding of unused rows is positioned from it.
            RowInGrid = 0



            ' The number format of cell (0, 6) is saved before Cells.Clear, because clearing also
            ' drops formats. It is then reapplied to the whole sheet so that every number written
            ' later uses it.
            Dim NumberFormatTotal As String = SumWorksheet.Cells(0, 6).NumberFormat
            SumWorksheet.Cells.Clear()
            ' Columns A to E get continuous vertical borders, and every row gets hairline
            ' horizontal separators. Column D, which holds workforce time units, is centred.
            SumWorksheet.Cells(0, 0, 0, 4).EntireColumn.Borders(BordersIndex.EdgeLeft).LineStyle = LineStyle.Continous
            SumWorksheet.Cells(0, 0, 0, 4).EntireColumn.Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.Continous
            SumWorksheet.Cells(0, 0, 0, 4).EntireColumn.Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.Continous
            SumWorksheet.Cells.EntireRow.Borders(BordersIndex.InsideHorizontal).LineStyle = LineStyle.Continous
            SumWorksheet.Cells.EntireRow.Borders(BordersIndex.InsideHorizontal).Weight = BorderWeight.Hairline
            SumWorksheet.Cells.NumberFormat = NumberFormatTotal
            SumWorksheet.Cells(0, 3).EntireColumn.HorizontalAlignment = HAlign.Center
            ' Rows hidden by the previous run below its last used row are shown again, so the new
            ' content is not written into hidden rows.
            SumWorksheet.Cells.EntireRow.Hidden = False

            InsertHeader("MainHeader")
            SumWorksheet.PageSetup.CenterHeader = estimate.FullPathOnDisk

            ' Row 0 holds the title and row 1 the description, each ending in a newline and a
            ' space. AutoFit on rows 0 and 1 then sizes them to the two-line text.
            Select Case tempType

                Case type.EntireEstimate
                    SumValues.SetText(0, 0, FullTitleForSheet & vbNewLine & " ")
                    SumValues.SetText(1, 0, "")

                Case type.Branch
                    SumValues.SetText(0, 0, String.Format(My.Resources.Summary_Chapter, barcode) & vbNewLine & " ")
                    SumValues.SetText(1, 0, descriptionbaq & vbNewLine & " ")

                Case type.Minute
                    If worktask Then
                        ' A task whose column-223 value is 1 uses the format that also shows
                        ' quantityinparent. Other tasks show only the label.
                        SumValues.SetText(0, 0, String.Format(My.Resources.Summary_Task2, barcode, quantityinparent.ToString) & vbNewLine & " ")
                    Else
                        SumValues.SetText(0, 0, String.Format(My.Resources.Summary_Task1, barcode) & vbNewLine & " ")
                    End If
                    SumValues.SetText(1, 0, descriptionbaq & vbNewLine & " ")

                Case type.GanttTask
                    SumValues.SetText(0, 0, String.Format(My.Resources.Summary_GanttTask) & vbNewLine & " ")
                    SumValues.SetText(1, 0, typology & vbNewLine & " ")
            End Select
            SumWorksheet.Cells(0, 0, 1, 0).EntireRow.AutoFit()

            Dim clause As String = ""
            ' The colour tag becomes a one-character test on position 9 (SQLite substr is 1-based)
            ' of the minute line's Freefield. For example, "Red" requires 'R' and "Purple"
            ' requires 'V'. An unlisted tag adds no condition.
            Select Case ColorButton.Tag
                Case "Red"
                    clause = " AND substr(m.Freefield,9,1) = 'R'"
                Case "Purple"
                    clause = " AND substr(m.Freefield,9,1) = 'V'"
                Case "Yellow"
                    clause = " AND substr(m.Freefield,9,1) = 'Y'"
                Case "Green"
                    clause = " AND substr(m.Freefield,9,1) = 'G'"
                Case "Orange"
                    clause = " AND substr(m.Freefield,9,1) = 'O'"
                Case "Blue"
                    clause = " AND substr(m.Freefield,9,1) = 'B'"
                Case "Pink"
                    clause = " AND substr(m.Freefield,9,1) = 'P'"
                Case Else
                    clause = ""
            End Select
            Dim whoseTask As String
            If cmbusers.SelectedIndex <> 0 Then
                whoseTask = CStr(cmbusers.SelectedItem)
                ' A trailing "*" in the owner name becomes a LIKE wildcard. For example, "Team*"
                ' gives BOQTheTaskOwner LIKE 'Team%', while a plain name is compared with '='.
                ' Quotes are doubled in both forms because the value is inlined.
                If whoseTask.EndsWith("*") Then
                    whoseTask = (whoseTask.Substring(0, whoseTask.Length - 1) & "%")
                    clause = clause & " AND b.BOQTheTaskOwner Like '" & whoseTask.Replace("'", "''") & "'"
                Else
                    clause = clause & " AND b.BOQTheTaskOwner = '" & whoseTask.Replace("'", "''") & "'"
                End If
            End If

            Dim minuteNumber As String = ""
            Dim baseNumber As String = ""
            ' The range applies only when both ends are 0 or more. minuteNumber filters on the
            ' minute alias m, and baseNumber filters on the BASE alias ba. Both are attached only
            ' to the Minute-scope queries, and later to the view filters.
            If indexofTotalrowMin > -1 And indexOfTotalRowMax > -1 Then
                minuteNumber = " AND m.LineNumber >= " & indexofTotalrowMin & " AND m.LineNumber <= " & indexOfTotalRowMax
                baseNumber = " AND ba.LineNumber >= " & indexofTotalrowMin & " AND ba.LineNumber <= " & indexOfTotalRowMax
            End If
            ' The BASE-table lines are scaled by their share of the minute line's quantity, with 0
            ' used when the minute quantity is 0. For example, BOQInternalQuantity 4, ba.Quantity
            ' 6 and m.Quantity 3 give a factor of 8. The PLWF form omits BOQInternalQuantity and
            ' is the one used for Minute scope.
            Dim newBOQinternalQuantityMT As String = "Case When m.Quantity = 0 Then 0 Else BOQInternalQuantity*ba.Quantity/m.Quantity END"
            Dim newBOQinternalQuantityPLWF As String = "Case When m.Quantity = 0 Then 0 Else ba.Quantity/m.Quantity END"

            Select Case tempType
                ' Whole-estimate and branch queries take every BoQ row whose hex index starts with
                ' significantname. They join minute lines whose TaskIndex equals the BoQ's
                ' BOQLinkedToParent, keep lines with linenumber > 0 and no internal-article
                ' reference, and weight every sum by BOQInternalQuantity. That weighting is why
                ' the results are later divided by DivideBy.
                Case type.EntireEstimate, type.Branch
                    sqlCommandForMT = "SELECT SetOfFields, MaterialKindID, sum(TotalMaterial*BOQInternalQuantity) as totalMaterial,sum(Quantity*BOQInternalQuantity) as totalQuantity FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesMT d ON m.RowID = d.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQHexIndex like '" & significantname & "%' AND linenumber > 0 AND ReferenceToInternalArticle = '' " & clause & " GROUP BY SetOfFields, MaterialKindID"
                    ' The ForBA form reaches minute lines through BASE rows that share the BoQ hex
                    ' index and point at the line by IDInMinutes. Its costs use the ratio factor
                    ' above, while its quantity uses ba.Quantity times BOQInternalQuantity. It
                    ' keeps no linenumber or internal-article conditions.
                    sqlCommandForMTForBA = "SELECT SetOfFields, MaterialKindID, sum(TotalMaterial*" & newBOQinternalQuantityMT & ") as totalMaterial,sum(ba.Quantity*BOQInternalQuantity) as totalQuantity FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesMT d ON m.RowID = d.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQHexIndex like '" & significantname & "%' " & clause & " GROUP BY SetOfFields, MaterialKindID"

                    ' Workforce lines are grouped by set of fields, time kind and the Workforce
                    ' table's unit. The LEFT JOIN keeps lines whose kind has no Workforce entry,
                    ' and those lines get a null TimeUnit.
                    sqlCommandForWF = "SELECT d.SetOfFields, d.TimeKindID, w.TimeUnit, sum(TimePerUnit*Quantity*BOQInternalQuantity) as totalTimeUnit, sum(TotalTime*BOQInternalQuantity) as totalTime, sum(TotalCostForTime*BOQInternalQuantity) as totalAmount FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesWF d ON m.RowID = d.IDInMinutes LEFT JOIN Workforce w ON d.TimeKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQHexIndex like '" & significantname & "%' and linenumber > 0 AND ReferenceToInternalArticle = '' " & clause & " GROUP BY d.SetOfFields, d.TimeKindID, w.TimeUnit"
                    sqlCommandForWFForBA = "SELECT d.SetOfFields, d.TimeKindID, w.TimeUnit, sum(TimePerUnit*ba.Quantity*BOQInternalQuantity) as totalTimeUnit, sum(TotalTime*" & newBOQinternalQuantityMT & ") as totalTime, sum(TotalCostForTime*" & newBOQinternalQuantityMT & ") as totalAmount FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesWF d ON m.RowID = d.IDInMinutes LEFT JOIN Workforce w ON d.TimeKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQHexIndex like '" & significantname & "%' " & clause & " GROUP BY d.SetOfFields, d.TimeKindID, w.TimeUnit"

                    ' Planner lines are renamed to the material column names (PlannerKindID as
                    ' MaterialKindID, TotalCostPL as totalMaterial). This lets them be stacked
                    ' with the material query by UNION ALL, whose column shapes must match.
                    sqlCommandForPL = "SELECT SetOfFields, PlannerKindID as MaterialKindID, sum(TotalCostPL*BOQInternalQuantity) as totalMaterial,sum(Quantity*BOQInternalQuantity) as totalQuantity FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQHexIndex like '" & significantname & "%' AND linenumber > 0 AND ReferenceToInternalArticle = '' " & clause & " GROUP BY SetOfFields, PlannerKindID"
                    sqlCommandForPLForBA = "SELECT SetOfFields, PlannerKindID as MaterialKindID, sum(TotalCostPL*" & newBOQinternalQuantityMT & ") as totalMaterial,sum(ba.Quantity*BOQInternalQuantity) as totalQuantity FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQHexIndex like '" & significantname & "%' " & clause & " GROUP BY SetOfFields, PlannerKindID"

                    ' Planner time lines are likewise aliased to the workforce column names so
                    ' they can be unioned with sqlCommandForWF. The PlannerKindID is matched
                    ' against Workforce to obtain a TimeUnit.
                    sqlCommandForPLWF = "SELECT d.SetOfFields, d.PlannerKindID as TimeKindID, w.TimeUnit, sum(TotalTimePerUnit*Quantity*BOQInternalQuantity) as totalTimeUnit, sum(TotalTimePL*BOQInternalQuantity) as totalTime, sum(TotalCostPL*BOQInternalQuantity) as totalAmount FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes LEFT JOIN Workforce w ON d.PlannerKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQHexIndex like '" & significantname & "%' and linenumber > 0 AND ReferenceToInternalArticle = '' " & clause & " GROUP BY d.SetOfFields, d.PlannerKindID, w.TimeUnit"
                    sqlCommandForPLWFForBA = "SELECT d.SetOfFields, d.PlannerKindID as TimeKindID, w.TimeUnit, sum(TotalTimePerUnit*ba.Quantity*BOQInternalQuantity) as totalTimeUnit, sum(TotalTimePL*" & newBOQinternalQuantityMT & ") as totalTime, sum(TotalCostPL*" & newBOQinternalQuantityMT & ") as totalAmount FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes LEFT JOIN Workforce w ON d.PlannerKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQHexIndex like '" & significantname & "%' " & clause & " GROUP BY d.SetOfFields, d.PlannerKindID, w.TimeUnit"

                ' Minute-scope queries sum raw line values without BOQInternalQuantity and add the
                ' line range through minuteNumber or baseNumber. Their results are shown without
                ' dividing by DivideBy.
                Case type.Minute
                    sqlCommandForMT = "SELECT SetOfFields, MaterialKindID, sum(TotalMaterial) as totalMaterial,sum(Quantity) as totalQuantity FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesMT d ON m.RowID = d.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQHexIndex like '" & significantname & "%' AND linenumber > 0 AND ReferenceToInternalArticle = '' " & clause & minuteNumber & " GROUP BY SetOfFields, MaterialKindID"
                    sqlCommandForMTForBA = "SELECT SetOfFields, MaterialKindID, sum(TotalMaterial*" & newBOQinternalQuantityPLWF & ") as totalMaterial,sum(ba.Quantity) as totalQuantity FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesMT d ON m.RowID = d.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQHexIndex like '" & significantname & "%' " & clause & baseNumber & " GROUP BY SetOfFields, MaterialKindID"

                    sqlCommandForWF = "SELECT d.SetOfFields, d.TimeKindID, w.TimeUnit, sum(TimePerUnit*Quantity) as totalTimeUnit, sum(TotalTime) as totalTime, sum(TotalCostForTime) as totalAmount FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesWF d ON m.RowID = d.IDInMinutes LEFT JOIN Workforce w ON d.TimeKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQHexIndex like '" & significantname & "%' and linenumber > 0 AND ReferenceToInternalArticle = '' " & clause & minuteNumber & " GROUP BY d.SetOfFields, d.TimeKindID, w.TimeUnit"
                    sqlCommandForWFForBA = "SELECT d.SetOfFields, d.TimeKindID, w.TimeUnit, sum(TimePerUnit*ba.Quantity) as totalTimeUnit, sum(TotalTime*" & newBOQinternalQuantityPLWF & ") as totalTime, sum(TotalCostForTime*" & newBOQinternalQuantityPLWF & ") as totalAmount FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesWF d ON m.RowID = d.IDInMinutes LEFT JOIN Workforce w ON d.TimeKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQHexIndex like '" & significantname & "%' " & clause & baseNumber & " GROUP BY d.SetOfFields, d.TimeKindID, w.TimeUnit"

                    sqlCommandForPL = "SELECT SetOfFields, PlannerKindID as MaterialKindID, sum(TotalCostPL) as totalMaterial,sum(Quantity) as totalQuantity FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQHexIndex like '" & significantname & "%' AND linenumber > 0 AND ReferenceToInternalArticle = '' " & clause & minuteNumber & " GROUP BY SetOfFields, PlannerKindID"
                    sqlCommandForPLForBA = "SELECT SetOfFields, PlannerKindID as MaterialKindID, sum(TotalCostPL*" & newBOQinternalQuantityPLWF & ") as totalMaterial,sum(ba.Quantity) as totalQuantity FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQHexIndex like '" & significantname & "%' " & clause & baseNumber & " GROUP BY SetOfFields, PlannerKindID"

                    sqlCommandForPLWF = "SELECT d.SetOfFields, d.PlannerKindID as TimeKindID, w.TimeUnit, sum(TotalTimePerUnit*Quantity) as totalTimeUnit, sum(TotalTimePL) as totalTime, sum(TotalCostPL) as totalAmount FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes LEFT JOIN Workforce w ON d.PlannerKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQHexIndex like '" & significantname & "%' and linenumber > 0 AND ReferenceToInternalArticle = '' " & clause & minuteNumber & " GROUP BY d.SetOfFields, d.PlannerKindID, w.TimeUnit"
                    sqlCommandForPLWFForBA = "SELECT d.SetOfFields, d.PlannerKindID as TimeKindID, w.TimeUnit, sum(TotalTimePerUnit*ba.Quantity) as totalTimeUnit, sum(TotalTimePL*" & newBOQinternalQuantityPLWF & ") as totalTime, sum(TotalCostPL*" & newBOQinternalQuantityPLWF & ") as totalAmount FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes LEFT JOIN Workforce w ON d.PlannerKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQHexIndex like '" & significantname & "%' " & clause & baseNumber & " GROUP BY d.SetOfFields, d.PlannerKindID, w.TimeUnit"

                Case type.GanttTask
                    ' Gantt queries choose their lines by the planner key and exclude minute rows
                    ' whose TaskIndex is the 24-character 'Y' constant. The CentralSummary mode
                    ' keeps those rows and handles them in summedquantity instead. A GanttFeature
                    ' value that matches none of the cases leaves every query string empty.
                    Dim GanttType As New Estimate.EGantt
                    GanttType = estimate.GanttFeature
                    Select Case GanttType
                        Case Estimate.EGantt.FullGantt, Estimate.EGantt.CentralPRCSummary
                            ' In FullGantt and CentralPRCSummary modes, each line counts for the
                            ' percentage of it allocated to the Gantt key. For example, Percent 25
                            ' contributes a quarter of TotalMaterial times BOQInternalQuantity.
                            sqlCommandForMT = "SELECT SetOfFields, MaterialKindID, sum(TotalMaterial*BOQInternalQuantity*g.Percent/100) as totalMaterial,sum(Quantity*BOQInternalQuantity*g.Percent/100) as totalQuantity FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesMT d ON m.RowID = d.IDInMinutes INNER JOIN DataMinutesGantt g ON m.RowID = g.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND g.KeyInGantt = '" & descriptionartice & "' AND linenumber > 0 AND ReferenceToInternalArticle = '' AND m.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' " & clause & " GROUP BY SetOfFields, MaterialKindID"
                            ' For BASE rows, the Gantt allocation is found through a second
                            ' Minutes alias, hm, that matches the BASE row's TaskIndex and
                            ' LineNumber. The percentage therefore comes from that line's
                            ' DataMinutesGantt row, not from the line the BASE row points at.
                            sqlCommandForMTForBA = "SELECT SetOfFields, MaterialKindID, sum(TotalMaterial*" & newBOQinternalQuantityMT & "*g.Percent/100) as totalMaterial,sum(ba.Quantity*BOQInternalQuantity*g.Percent/100) as totalQuantity FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesMT d ON m.RowID = d.IDInMinutes INNER JOIN Minutes hm ON ba.TaskIndex = hm.TaskIndex AND ba.LineNumber = hm.LineNumber INNER JOIN DataMinutesGantt g ON hm.RowID = g.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND hm.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND g.KeyInGantt = '" & descriptionartice & "' " & clause & " GROUP BY SetOfFields, MaterialKindID"

                            sqlCommandForWF = "SELECT d.SetOfFields, d.TimeKindID, w.TimeUnit, sum(TimePerUnit*Quantity*BOQInternalQuantity*g.Percent/100) as totalTimeUnit, sum(TotalTime*BOQInternalQuantity*g.Percent/100) as totalTime, sum(TotalCostForTime*BOQInternalQuantity*g.Percent/100) as totalAmount FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesWF d ON m.RowID = d.IDInMinutes INNER JOIN DataMinutesGantt g ON m.RowID = g.IDInMinutes LEFT JOIN Workforce w ON d.TimeKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND g.KeyInGantt = '" & descriptionartice & "' and linenumber > 0 AND ReferenceToInternalArticle = '' AND m.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' " & clause & " GROUP BY d.SetOfFields, d.TimeKindID, w.TimeUnit"
                            sqlCommandForWFForBA = "SELECT d.SetOfFields, d.TimeKindID, w.TimeUnit, sum(TimePerUnit*ba.Quantity*BOQInternalQuantity*g.Percent/100) as totalTimeUnit, sum(TotalTime*" & newBOQinternalQuantityMT & "*g.Percent/100) as totalTime, sum(TotalCostForTime*" & newBOQinternalQuantityMT & "*g.Percent/100) as totalAmount FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesWF d ON m.RowID = d.IDInMinutes INNER JOIN Minutes hm ON ba.TaskIndex = hm.TaskIndex AND ba.LineNumber = hm.LineNumber INNER JOIN DataMinutesGantt g ON hm.RowID = g.IDInMinutes LEFT JOIN Workforce w ON d.TimeKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND hm.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND g.KeyInGantt = '" & descriptionartice & "' " & clause & " GROUP BY d.SetOfFields, d.TimeKindID, w.TimeUnit"

                            sqlCommandForPL = "SELECT SetOfFields, PlannerKindID as MaterialKindID, sum(TotalCostPL*BOQInternalQuantity*g.Percent/100) as totalMaterial,sum(Quantity*BOQInternalQuantity*g.Percent/100) as totalQuantity FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes INNER JOIN DataMinutesGantt g ON m.RowID = g.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND g.KeyInGantt = '" & descriptionartice & "' AND linenumber > 0 AND ReferenceToInternalArticle = '' AND m.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' " & clause & " GROUP BY SetOfFields, PlannerKindID"
                            sqlCommandForPLForBA = "SELECT SetOfFields, PlannerKindID as MaterialKindID, sum(TotalCostPL*" & newBOQinternalQuantityMT & "*g.Percent/100) as totalMaterial,sum(ba.Quantity*BOQInternalQuantity*g.Percent/100) as totalQuantity FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes INNER JOIN Minutes hm ON ba.TaskIndex = hm.TaskIndex AND ba.LineNumber = hm.LineNumber INNER JOIN DataMinutesGantt g ON hm.RowID = g.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND hm.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND g.KeyInGantt = '" & descriptionartice & "' " & clause & " GROUP BY SetOfFields, PlannerKindID"
                            sqlCommandForPLWF = "SELECT d.SetOfFields, d.PlannerKindID as TimeKindID, w.TimeUnit, sum(TotalTimePerUnit*Quantity*BOQInternalQuantity*g.Percent/100) as totalTimeUnit, sum(TotalTimePL*BOQInternalQuantity*g.Percent/100) as totalTime, sum(TotalCostPL*BOQInternalQuantity*g.Percent/100) as totalAmount FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes INNER JOIN DataMinutesGantt g ON m.RowID = g.IDInMinutes LEFT JOIN Workforce w ON d.PlannerKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND g.KeyInGantt = '" & descriptionartice & "' and linenumber > 0 AND ReferenceToInternalArticle = '' AND m.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' " & clause & " GROUP BY d.SetOfFields, d.PlannerKindID, w.TimeUnit"
                            sqlCommandForPLWFForBA = "SELECT d.SetOfFields, d.PlannerKindID as TimeKindID, w.TimeUnit, sum(TotalTimePerUnit*ba.Quantity*BOQInternalQuantity*g.Percent/100) as totalTimeUnit, sum(TotalTimePL*" & newBOQinternalQuantityMT & "*g.Percent/100) as totalTime, sum(TotalCostPL*" & newBOQinternalQuantityMT & "*g.Percent/100) as totalAmount FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes INNER JOIN Minutes hm ON ba.TaskIndex = hm.TaskIndex AND ba.LineNumber = hm.LineNumber INNER JOIN DataMinutesGantt g ON hm.RowID = g.IDInMinutes LEFT JOIN Workforce w ON d.PlannerKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND hm.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND g.KeyInGantt = '" & descriptionartice & "' " & clause & " GROUP BY d.SetOfFields, d.PlannerKindID, w.TimeUnit"
                            ' CentralPRCSummary also counts lines that have no Gantt allocation at
                            ' all. In those queries the LEFT JOIN with "g.KeyInGantt IS NULL"
                            ' keeps only unallocated lines, which are chosen through their BoQ's
                            ' BoQKeyInGantt and summed at full weight, without Percent.
                            If estimate.GanttFeature = Estimate.EGantt.CentralPRCSummary Then
                                sqlCommandForMTOutOfGantt = "SELECT SetOfFields, MaterialKindID, sum(TotalMaterial*BOQInternalQuantity) as totalMaterial,sum(Quantity*BOQInternalQuantity) as totalQuantity FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesMT d ON m.RowID = d.IDInMinutes LEFT Join DataMinutesGantt g ON m.RowID = g.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BoQKeyInGantt = '" & descriptionartice & "' AND g.KeyInGantt IS NULL AND linenumber > 0 AND ReferenceToInternalArticle = '' AND m.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' " & clause & " GROUP BY SetOfFields, MaterialKindID"
                                sqlCommandForMTForBAOutOfGantt = "SELECT SetOfFields, MaterialKindID, sum(TotalMaterial*" & newBOQinternalQuantityMT & ") as totalMaterial,sum(ba.Quantity*BOQInternalQuantity) as totalQuantity FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesMT d ON m.RowID = d.IDInMinutes INNER JOIN Minutes hm ON ba.TaskIndex = hm.TaskIndex AND ba.LineNumber = hm.LineNumber LEFT JOIN DataMinutesGantt g ON hm.RowID = g.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BoQKeyInGantt = '" & descriptionartice & "' AND g.KeyInGantt IS NULL " & clause & " GROUP BY SetOfFields, MaterialKindID"
                                sqlCommandForWFOutOfGantt = "SELECT d.SetOfFields, d.TimeKindID, w.TimeUnit, sum(TimePerUnit*Quantity*BOQInternalQuantity) as totalTimeUnit, sum(TotalTime*BOQInternalQuantity) as totalTime, sum(TotalCostForTime*BOQInternalQuantity) as totalAmount FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesWF d ON m.RowID = d.IDInMinutes LEFT JOIN Workforce w ON d.TimeKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields LEFT Join DataMinutesGantt g ON m.RowID = g.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BoQKeyInGantt = '" & descriptionartice & "' AND g.KeyInGantt IS NULL and linenumber > 0 AND ReferenceToInternalArticle = '' AND m.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' " & clause & " GROUP BY d.SetOfFields, d.TimeKindID, w.TimeUnit"
                                sqlCommandForWFForBAOutOfGantt = "SELECT d.SetOfFields, d.TimeKindID, w.TimeUnit, sum(TimePerUnit*ba.Quantity*BOQInternalQuantity) as totalTimeUnit, sum(TotalTime*" & newBOQinternalQuantityMT & ") as totalTime, sum(TotalCostForTime*" & newBOQinternalQuantityMT & ") as totalAmount FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesWF d ON m.RowID = d.IDInMinutes LEFT JOIN Workforce w ON d.TimeKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields INNER JOIN Minutes hm ON ba.TaskIndex = hm.TaskIndex AND ba.LineNumber = hm.LineNumber LEFT JOIN DataMinutesGantt g ON hm.RowID = g.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BoQKeyInGantt = '" & descriptionartice & "' AND g.KeyInGantt IS NULL " & clause & " GROUP BY d.SetOfFields, d.TimeKindID, w.TimeUnit"

                                sqlCommandForPLOutOfGantt = "SELECT SetOfFields, PlannerKindID as MaterialKindID, sum(TotalCostPL*BOQInternalQuantity) as totalMaterial,sum(Quantity*BOQInternalQuantity) as totalQuantity FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes LEFT Join DataMinutesGantt g ON m.RowID = g.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BoQKeyInGantt = '" & descriptionartice & "' AND g.KeyInGantt IS NULL AND linenumber > 0 AND ReferenceToInternalArticle = '' AND m.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' " & clause & " GROUP BY SetOfFields, PlannerKindID"
                                sqlCommandForPLForBAOutOfGantt = "SELECT SetOfFields, PlannerKindID as MaterialKindID, sum(TotalCostPL*" & newBOQinternalQuantityMT & ") as totalMaterial,sum(ba.Quantity*BOQInternalQuantity) as totalQuantity FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes INNER JOIN Minutes hm ON ba.TaskIndex = hm.TaskIndex AND ba.LineNumber = hm.LineNumber LEFT JOIN DataMinutesGantt g ON hm.RowID = g.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BoQKeyInGantt = '" & descriptionartice & "' AND g.KeyInGantt IS NULL " & clause & " GROUP BY SetOfFields, PlannerKindID"
                                sqlCommandForPLWFOutOfGantt = "SELECT d.SetOfFields, d.PlannerKindID as TimeKindID, w.TimeUnit, sum(TotalTimePerUnit*Quantity*BOQInternalQuantity) as totalTimeUnit, sum(TotalTimePL*BOQInternalQuantity) as totalTime, sum(TotalCostPL*BOQInternalQuantity) as totalAmount FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes LEFT JOIN Workforce w ON d.PlannerKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields LEFT Join DataMinutesGantt g ON m.RowID = g.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BoQKeyInGantt = '" & descriptionartice & "' AND g.KeyInGantt IS NULL and linenumber > 0 AND ReferenceToInternalArticle = '' AND m.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' " & clause & " GROUP BY d.SetOfFields, d.PlannerKindID, w.TimeUnit"
                                sqlCommandForPLWFForBAOutOfGantt = "SELECT d.SetOfFields, d.PlannerKindID as TimeKindID, w.TimeUnit, sum(TotalTimePerUnit*ba.Quantity*BOQInternalQuantity) as totalTimeUnit, sum(TotalTimePL*" & newBOQinternalQuantityMT & ") as totalTime, sum(TotalCostPL*" & newBOQinternalQuantityMT & ") as totalAmount FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes LEFT JOIN Workforce w ON d.PlannerKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields INNER JOIN Minutes hm ON ba.TaskIndex = hm.TaskIndex AND ba.LineNumber = hm.LineNumber LEFT JOIN DataMinutesGantt g ON hm.RowID = g.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BoQKeyInGantt = '" & descriptionartice & "' AND g.KeyInGantt IS NULL " & clause & " GROUP BY d.SetOfFields, d.PlannerKindID, w.TimeUnit"
                            End If

                        Case Estimate.EGantt.CentralSummary
                            ' When the estimate has a base database, rows whose TaskIndex is the
                            ' 'Y' constant are weighted by (QuantityInBase +
                            ' QuantityInBaseFromHat) / Quantity instead of BoQInternalQuantity.
                            ' For example, 6 + 2 over 4 gives 2. No ForBA variants are built in
                            ' this mode, and the combination below unions only the plain and
                            ' planner queries.
                            Dim summedquantity As String = "BoQInternalQuantity"
                            If estimate.DatabaseOfEstimate Then summedquantity = "CASE WHEN TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' THEN (QuantityInBase + QuantityInBaseFromHat)/Quantity ELSE BoQInternalQuantity END"
                            sqlCommandForMT = "SELECT SetOfFields, MaterialKindID, sum(TotalMaterial*" & summedquantity & "*g.Percent/100) as totalMaterial,sum(Quantity*" & summedquantity & "*g.Percent/100) as totalQuantity FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesMT d ON m.RowID = d.IDInMinutes INNER JOIN DataMinutesGantt g ON m.RowID = g.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND g.KeyInGantt = '" & descriptionartice & "' AND linenumber > 0 AND ReferenceToInternalArticle = '' " & clause & " GROUP BY SetOfFields, MaterialKindID"
                            sqlCommandForWF = "SELECT d.SetOfFields, d.TimeKindID, w.TimeUnit, sum(TimePerUnit*Quantity*" & summedquantity & "*g.Percent/100) as totalTimeUnit, sum(TotalTime*" & summedquantity & "*g.Percent/100) as totalTime, sum(TotalCostForTime*" & summedquantity & "*g.Percent/100) as totalAmount FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesWF d ON m.RowID = d.IDInMinutes INNER JOIN DataMinutesGantt g ON m.RowID = g.IDInMinutes LEFT JOIN Workforce w ON d.TimeKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND g.KeyInGantt = '" & descriptionartice & "' and linenumber > 0 AND ReferenceToInternalArticle = '' " & clause & " GROUP BY d.SetOfFields, d.TimeKindID, w.TimeUnit"

                            sqlCommandForPL = "SELECT SetOfFields, PlannerKindID as MaterialKindID, sum(TotalCostPL*" & summedquantity & "*g.Percent/100) as totalMaterial,sum(Quantity*" & summedquantity & "*g.Percent/100) as totalQuantity FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes INNER JOIN DataMinutesGantt g ON m.RowID = g.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND g.KeyInGantt = '" & descriptionartice & "' AND linenumber > 0 AND ReferenceToInternalArticle = '' " & clause & " GROUP BY SetOfFields, PlannerKindID"
                            sqlCommandForPLWF = "SELECT d.SetOfFields, d.PlannerKindID as TimeKindID, w.TimeUnit, sum(TotalTimePerUnit*Quantity*" & summedquantity & "*g.Percent/100) as totalTimeUnit, sum(TotalTimePL*" & summedquantity & "*g.Percent/100) as totalTime, sum(TotalCostPL*" & summedquantity & "*g.Percent/100) as totalAmount FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes INNER JOIN DataMinutesGantt g ON m.RowID = g.IDInMinutes LEFT JOIN Workforce w ON d.PlannerKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND g.KeyInGantt = '" & descriptionartice & "' and linenumber > 0 AND ReferenceToInternalArticle = '' " & clause & " GROUP BY d.SetOfFields, d.PlannerKindID, w.TimeUnit"

                        Case Estimate.EGantt.CentralStrictSummaryinBoQ
                            ' CentralStrictSummaryinBoQ selects lines only through their BoQ's
                            ' BoQKeyInGantt and applies no Gantt percentage. Each line therefore
                            ' counts once at full BOQInternalQuantity weight.
                            sqlCommandForMT = "SELECT SetOfFields, MaterialKindID, sum(TotalMaterial*BOQInternalQuantity) as totalMaterial,sum(Quantity*BOQInternalQuantity) as totalQuantity FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesMT d ON m.RowID = d.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BoQKeyInGantt = '" & descriptionartice & "' AND linenumber > 0 AND ReferenceToInternalArticle = '' AND m.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' " & clause & " GROUP BY SetOfFields, MaterialKindID"
                            sqlCommandForMTForBA = "SELECT SetOfFields, MaterialKindID, sum(TotalMaterial*" & newBOQinternalQuantityMT & ") as totalMaterial,sum(ba.Quantity*BOQInternalQuantity) as totalQuantity FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesMT d ON m.RowID = d.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BoQKeyInGantt = '" & descriptionartice & "' " & clause & " GROUP BY SetOfFields, MaterialKindID"
                            sqlCommandForWF = "SELECT d.SetOfFields, d.TimeKindID, w.TimeUnit, sum(TimePerUnit*Quantity*BOQInternalQuantity) as totalTimeUnit, sum(TotalTime*BOQInternalQuantity) as totalTime, sum(TotalCostForTime*BOQInternalQuantity) as totalAmount FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesWF d ON m.RowID = d.IDInMinutes LEFT JOIN Workforce w ON d.TimeKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BoQKeyInGantt = '" & descriptionartice & "' and linenumber > 0 AND ReferenceToInternalArticle = '' AND m.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' " & clause & " GROUP BY d.SetOfFields, d.TimeKindID, w.TimeUnit"
                            sqlCommandForWFForBA = "SELECT d.SetOfFields, d.TimeKindID, w.TimeUnit, sum(TimePerUnit*ba.Quantity*BOQInternalQuantity) as totalTimeUnit, sum(TotalTime*" & newBOQinternalQuantityMT & ") as totalTime, sum(TotalCostForTime*" & newBOQinternalQuantityMT & ") as totalAmount FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesWF d ON m.RowID = d.IDInMinutes LEFT JOIN Workforce w ON d.TimeKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BoQKeyInGantt = '" & descriptionartice & "' " & clause & " GROUP BY d.SetOfFields, d.TimeKindID, w.TimeUnit"

                            sqlCommandForPL = "SELECT SetOfFields, PlannerKindID as MaterialKindID, sum(TotalCostPL*BOQInternalQuantity) as totalMaterial,sum(Quantity*BOQInternalQuantity) as totalQuantity FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BoQKeyInGantt = '" & descriptionartice & "' AND linenumber > 0 AND ReferenceToInternalArticle = '' AND m.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' " & clause & " GROUP BY SetOfFields, PlannerKindID"
                            sqlCommandForPLForBA = "SELECT SetOfFields, PlannerKindID as MaterialKindID, sum(TotalCostPL*" & newBOQinternalQuantityMT & ") as totalMaterial,sum(ba.Quantity*BOQInternalQuantity) as totalQuantity FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BoQKeyInGantt = '" & descriptionartice & "' " & clause & " GROUP BY SetOfFields, PlannerKindID"
                            sqlCommandForPLWF = "SELECT d.SetOfFields, d.PlannerKindID as TimeKindID, w.TimeUnit, sum(TotalTimePerUnit*Quantity*BOQInternalQuantity) as totalTimeUnit, sum(TotalTimePL*BOQInternalQuantity) as totalTime, sum(TotalCostPL*BOQInternalQuantity) as totalAmount FROM Boq b INNER JOIN Minutes m ON m.TaskIndex = b.BOQLinkedToParent INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes LEFT JOIN Workforce w ON d.PlannerKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BoQKeyInGantt = '" & descriptionartice & "' and linenumber > 0 AND ReferenceToInternalArticle = '' AND m.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' " & clause & " GROUP BY d.SetOfFields, d.PlannerKindID, w.TimeUnit"
                            sqlCommandForPLWFForBA = "SELECT d.SetOfFields, d.PlannerKindID as TimeKindID, w.TimeUnit, sum(TotalTimePerUnit*ba.Quantity*BOQInternalQuantity) as totalTimeUnit, sum(TotalTimePL*" & newBOQinternalQuantityMT & ") as totalTime, sum(TotalCostPL*" & newBOQinternalQuantityMT & ") as totalAmount FROM Boq b INNER JOIN BASE ba ON b.BoQHexIndex = ba.BoQHexIndex INNER JOIN Minutes m ON m.RowID = ba.IDInMinutes INNER JOIN DataMinutesPL d ON m.RowID = d.IDInMinutes LEFT JOIN Workforce w ON d.PlannerKindID = w.TimeKindId AND d.SetOfFields = w.SetOfFields WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BoQKeyInGantt = '" & descriptionartice & "' " & clause & " GROUP BY d.SetOfFields, d.PlannerKindID, w.TimeUnit"
                    End Select

            End Select

            ' Every case combines the pieces with UNION ALL and then re-aggregates by set of
            ' fields and kind, so material and planner amounts for the same key add up in one row.
            ' With a base database, the ForBA pieces are added; CentralSummary adds only MT and
            ' PL. In CentralPRCSummary the OutOfGantt pieces are added as well.
            If estimate.DatabaseOfEstimate Then
                If tempType = type.GanttTask Then
                    Select Case estimate.GanttFeature
                        Case Estimate.EGantt.CentralSummary
                            sqlCommandForMT = "SELECT SetOfFields, MaterialKindID, SUM(totalMaterial) as totalMaterial, SUM(totalQuantity) as totalQuantity  FROM ( " & sqlCommandForMT & " UNION ALL " & sqlCommandForPL & ") GROUP BY SetOfFields, MaterialKindID ORDER BY SetOfFields, MaterialKindID"
                            sqlCommandForWF = "SELECT SetOfFields, TimeKindID, TimeUnit, sum(totalTimeUnit) as totalTimeUnit, sum(totalTime) as totalTime, sum(totalAmount) as totalAmount FROM ( " & sqlCommandForWF & " UNION ALL " & sqlCommandForPLWF & ") GROUP BY SetOfFields, TimeKindID, TimeUnit ORDER BY SetOfFields, TimeKindID, TimeUnit"

                        Case Estimate.EGantt.CentralPRCSummary
                            sqlCommandForMT = "SELECT SetOfFields, MaterialKindID, SUM(totalMaterial) as totalMaterial, SUM(totalQuantity) as totalQuantity  FROM ( " & sqlCommandForMT & " UNION ALL " & sqlCommandForMTForBA & " UNION ALL " & sqlCommandForMTOutOfGantt & " UNION ALL " & sqlCommandForMTForBAOutOfGantt & " UNION ALL " & sqlCommandForPL & " UNION ALL " & sqlCommandForPLForBA & " UNION ALL " & sqlCommandForPLOutOfGantt & " UNION ALL " & sqlCommandForPLForBAOutOfGantt & ") GROUP BY SetOfFields, MaterialKindID ORDER BY SetOfFields, MaterialKindID"
                            sqlCommandForWF = "SELECT SetOfFields, TimeKindID, TimeUnit, sum(totalTimeUnit) as totalTimeUnit, sum(totalTime) as totalTime, sum(totalAmount) as totalAmount FROM ( " & sqlCommandForWF & " UNION ALL " & sqlCommandForWFForBA & " UNION ALL " & sqlCommandForWFOutOfGantt & " UNION ALL " & sqlCommandForWFForBAOutOfGantt & " UNION ALL " & sqlCommandForPLWF & " UNION ALL " & sqlCommandForPLWFForBA & " UNION ALL " & sqlCommandForPLWFOutOfGantt & " UNION ALL " & sqlCommandForPLWFForBAOutOfGantt & ") GROUP BY SetOfFields, TimeKindID, TimeUnit ORDER BY SetOfFields, TimeKindID, TimeUnit"
                        Case Else
                            sqlCommandForMT = "SELECT SetOfFields, MaterialKindID, SUM(totalMaterial) as totalMaterial, SUM(totalQuantity) as totalQuantity  FROM ( " & sqlCommandForMT & " UNION ALL " & sqlCommandForMTForBA & " UNION ALL " & sqlCommandForPL & " UNION ALL " & sqlCommandForPLForBA & ") GROUP BY SetOfFields, MaterialKindID ORDER BY SetOfFields, MaterialKindID"
                            sqlCommandForWF = "SELECT SetOfFields, TimeKindID, TimeUnit, sum(totalTimeUnit) as totalTimeUnit, sum(totalTime) as totalTime, sum(totalAmount) as totalAmount FROM ( " & sqlCommandForWF & " UNION ALL " & sqlCommandForWFForBA & " UNION ALL " & sqlCommandForPLWF & " UNION ALL " & sqlCommandForPLWFForBA & ") GROUP BY SetOfFields, TimeKindID, TimeUnit ORDER BY SetOfFields, TimeKindID, TimeUnit"
                    End Select
                Else
                    sqlCommandForMT = "SELECT SetOfFields, MaterialKindID, SUM(totalMaterial) as totalMaterial, SUM(totalQuantity) as totalQuantity  FROM ( " & sqlCommandForMT & " UNION ALL " & sqlCommandForMTForBA & " UNION ALL " & sqlCommandForPL & " UNION ALL " & sqlCommandForPLForBA & ") GROUP BY SetOfFields, MaterialKindID ORDER BY SetOfFields, MaterialKindID"
                    sqlCommandForWF = "SELECT SetOfFields, TimeKindID, TimeUnit, sum(totalTimeUnit) as totalTimeUnit, sum(totalTime) as totalTime, sum(totalAmount) as totalAmount FROM ( " & sqlCommandForWF & " UNION ALL " & sqlCommandForWFForBA & " UNION ALL " & sqlCommandForPLWF & " UNION ALL " & sqlCommandForPLWFForBA & ") GROUP BY SetOfFields, TimeKindID, TimeUnit ORDER BY SetOfFields, TimeKindID, TimeUnit"
                End If
            ElseIf tempType = type.GanttTask AndAlso estimate.GanttFeature = Estimate.EGantt.CentralPRCSummary Then
                sqlCommandForMT = "SELECT SetOfFields, MaterialKindID, SUM(totalMaterial) as totalMaterial, SUM(totalQuantity) as totalQuantity  FROM ( " & sqlCommandForMT & " UNION ALL " & sqlCommandForMTOutOfGantt & " UNION ALL " & sqlCommandForPL & " UNION ALL " & sqlCommandForPLOutOfGantt & ") GROUP BY SetOfFields, MaterialKindID ORDER BY SetOfFields, MaterialKindID"
                sqlCommandForWF = "SELECT SetOfFields, TimeKindID, TimeUnit, sum(totalTimeUnit) as totalTimeUnit, sum(totalTime) as totalTime, sum(totalAmount) as totalAmount FROM ( " & sqlCommandForWF & " UNION ALL " & sqlCommandForWFOutOfGantt & " UNION ALL " & sqlCommandForPLWF & " UNION ALL " & sqlCommandForPLWFOutOfGantt & ") GROUP BY SetOfFields, TimeKindID, TimeUnit ORDER BY SetOfFields, TimeKindID, TimeUnit"
            Else
                sqlCommandForMT = "SELECT SetOfFields, MaterialKindID, SUM(totalMaterial) as totalMaterial, SUM(totalQuantity) as totalQuantity  FROM ( " & sqlCommandForMT & " UNION ALL " & sqlCommandForPL & ") GROUP BY SetOfFields, MaterialKindID ORDER BY SetOfFields, MaterialKindID"
                sqlCommandForWF = "SELECT SetOfFields, TimeKindID, TimeUnit, sum(totalTimeUnit) as totalTimeUnit, sum(totalTime) as totalTime, sum(totalAmount) as totalAmount FROM ( " & sqlCommandForWF & " UNION ALL " & sqlCommandForPLWF & ") GROUP BY SetOfFields, TimeKindID, TimeUnit ORDER BY SetOfFields, TimeKindID, TimeUnit"
            End If

            Dim userKey As String = ""
            ' Visibility is read for a key made of the profile ID, an underscore and the Windows
            ' user name. For the Admin profile, or with no profile, the key stays empty and the
            ' visibility rows stored under it are used.
            If estimate.UserProfile IsNot Nothing AndAlso estimate.UserProfile.ProfileID <> "Admin" Then
                userKey = estimate.UserProfile.ProfileID & "_" & Environment.UserName
            End If
            ' The totals are wrapped so that every set of fields defined with a material or
            ' planner kind column produces at least one row. Visible is non-null when the user's
            ' formatting places one of that set's columns (PositionOfField > 0, FromWHichTable 1
            ' or 16), and the totals columns are null when the set had no matching lines.
            Dim setOfFieldsQuery As String = "Select SetOfFields,SetOfFieldName From MincolsDefinition  Where HardColumnName = 'MaterialKindID' OR HardColumnName = 'PlannerKindID'"
            Dim visibleSetOfFieldsQuery As String = "Select Distinct SetOfFields From MincolsDefinition d Inner Join MincolsFormatting f On d.ColumnID = f.ColumnID Where PositionOfField > 0 AND User = '" & userKey.Replace("'", "''") & "' AND FromWHichTable IN(" & 1 & "," & 16 & ")"
            sqlCommandForMT = "Select a.SetOfFields as SetOfFields, v.setoffields as Visible, MaterialKindID, totalMaterial, totalQuantity From (" & setOfFieldsQuery & ") a Left Join (" & visibleSetOfFieldsQuery & ") v on a.SetOfFields = v.SetOfFields Left Join (" & sqlCommandForMT & ") b on a.SetOfFields = b.SetOfFields Order by a.SetOfFieldName, b.MaterialKindID "
            ' The workforce wrapper repeats the same pattern for sets with a time or planner kind
            ' column, using FromWHichTable values 2 and 16. Its ordering by set name, time kind
            ' and unit drives the order of the workforce rows on the sheet.
            setOfFieldsQuery = "Select SetOfFields,SetOfFieldName From MincolsDefinition  Where HardColumnName = 'TimeKindID' Or HardColumnName = 'PlannerKindID'"
            visibleSetOfFieldsQuery = "Select Distinct SetOfFields From MincolsDefinition d Inner Join MincolsFormatting f On d.ColumnID = f.ColumnID Where PositionOfField > 0 AND User = '" & userKey.Replace("'", "''") & "' AND FromWHichTable IN(" & 2 & "," & 16 & ")"
            sqlCommandForWF = "Select a.SetOfFields as SetOfFields, v.setoffields as Visible, TimeKindID, TimeUnit, totalTimeUnit, totalTime, totalAmount From (" & setOfFieldsQuery & ") a Left Join (" & visibleSetOfFieldsQuery & ") v on a.SetOfFields = v.SetOfFields Left Join (" & sqlCommandForWF & ") b on a.SetOfFields = b.SetOfFields Order by a.SetOfFieldName, b.TimeKindID, b.TimeUnit "

            Dim tempDataTable As New DataTable
            Dim _dataAdapter = New SQLiteDataAdapter(sqlCommandForMT, estimate.EstimateConnection)

            Dim _dataRow As DataRow
            _dataAdapter.Fill(tempDataTable)
            Dim setOfFieldename As String = ""

            Dim tempColumnDefiner As QDAPI.ColumnDefiner


            estimate.Initialize(False)
            Dim DataMT As New DataTable

            ' The command text given here is replaced before every Fill in the loop, so names are
            ' always loaded for the set of fields of the current row.
            Dim dataadapterMt As New SQLiteDataAdapter("Select MaterialKindID, FullNameMT from Material Where SetOfFields = '" & setOfFieldename & "'", estimate.EstimateConnection)
            Dim index As Integer
            For index = 0 To tempDataTable.Rows.Count - 1
                _dataRow = tempDataTable.Rows(index)
                ' A row is written only when its set has a KindID column in VarColsMinutes and the
                ' set is either visible or has a kind. A visible set without totals therefore
                ' still produces its header block.
                If VarColsMinutes.ContainsKey(_dataRow("SetOfFields") & "_KindID") AndAlso (Not IsDBNull(_dataRow("Visible")) OrElse Not IsDBNull(_dataRow("MaterialKindID"))) Then
                    ' The rows arrive ordered by set name, so a change of SetOfFields starts a new
                    ' block. The set's material names are loaded with MaterialKindID as primary
                    ' key so that Rows.Find can resolve each kind below.
                    If setOfFieldename <> _dataRow("SetOfFields") Then
                        DataMT = New DataTable
                        dataadapterMt.SelectCommand.CommandText = "Select MaterialKindID, FullNameMT from Material Where SetOfFields = '" & _dataRow("SetOfFields").ToString().Replace("'", "''") & "'"
                        dataadapterMt.Fill(DataMT)
                        Dim TotalKeys(0) As DataColumn
                        TotalKeys(0) = DataMT.Columns("MaterialKindID")
                        DataMT.PrimaryKey = TotalKeys
                        ' A set with no materials, or whose cost-per-unit column exists but is not
                        ' part of cost per unit, gets no block. Because setOfFieldename is left
                        ' unchanged, each following row of that set repeats this lookup and is
                        ' skipped too.
                        If DataMT.Rows.Count = 0 OrElse (VarColsMinutes.ContainsKey(_dataRow("SetOfFields") & "_TotalCostPerUnitEstCur") AndAlso Not CBool(VarColsMinutes(_dataRow("SetOfFields") & "_TotalCostPerUnitEstCur").IsPartOfCostPerUnit)) Then
                            Continue For
                        End If
                        ' The previous set's Total is inserted before the new MaterialHeader, so
                        ' each block is closed only when the next one starts. The last one is
                        ' closed after the loop.
                        If setOfFieldename <> "" Then
                            InsertHeader("Total", setOfFieldename)
                        End If
                        InsertHeader("MaterialHeader")
                        setOfFieldename = _dataRow("SetOfFields")
                        tempColumnDefiner = VarColsMinutes(setOfFieldename & "_KindID")
                        Dim detailLevelKindID = tempColumnDefiner.SetOfFieldNameL
                        ' The set's display name goes two rows above the current write row, inside
                        ' the block InsertHeader has just added.
                        SumValues.SetText(RowInGrid - 2, 0, detailLevelKindID)

                    End If
                    ' A null kind comes from a set that joined no totals. Such a row contributes
                    ' only the header above and no data row.
                    If Not IsDBNull(_dataRow("MaterialKindID")) Then
                        Dim CurrentMaterial As String = CStr(_dataRow("MaterialKindID"))
                        ' An empty kind is labelled with the "not mentioned" resource text. A kind
                        ' found with a non-empty FullNameMT shows that name, and any other kind
                        ' shows its ID in brackets, for example "[K12]".
                        If CurrentMaterial = "" Then
                            SumValues.SetText(RowInGrid, 0, My.Resources.Summary_KindOfMaterialNotMentioned)
                        Else
                            Dim DataMTRowfound As DataRow = DataMT.Rows.Find(CurrentMaterial)
                            If DataMTRowfound IsNot Nothing AndAlso DataMTRowfound.Item("FullNameMT") <> "" Then
                                SumValues.SetText(RowInGrid, 0, DataMTRowfound.Item("FullNameMT").ToString)
                            Else
                                SumValues.SetText(RowInGrid, 0, "[" & CurrentMaterial & "]")
                            End If
                        End If
                        ' Only whole-estimate and branch figures are divided by DivideBy. Minute
                        ' and Gantt figures are written as summed. The quantity cell is left blank
                        ' for lines without a kind, since their quantities mix different kinds.
                        Select Case tempType
                            Case type.EntireEstimate, type.Branch
                                SetNumberInSheet(RowInGrid, 1, _dataRow("totalMaterial") / DivideBy)
                                If CurrentMaterial = "" Then
                                    SumValues.SetText(RowInGrid, 2, "")
                                Else
                                    SetNumberInSheet(RowInGrid, 2, _dataRow("totalQuantity") / DivideBy)
                                End If
                            Case Else
                                SetNumberInSheet(RowInGrid, 1, _dataRow("totalMaterial"))
                                If CurrentMaterial = "" Then
                                    SumValues.SetText(RowInGrid, 2, "")
                                Else
                                    SetNumberInSheet(RowInGrid, 2, _dataRow("totalQuantity"))
                                End If
                        End Select
                        RowInGrid += 1
                    End If
                End If
            Next
            ' Closes the last material block, if any block was opened.
            If setOfFieldename <> "" Then InsertHeader("Total", setOfFieldename)

            tempDataTable = New DataTable
            ' The workforce pass reuses the adapter, the table and the set-name variables, so
            ' setOfFieldename is reset here. Otherwise the first workforce set could be mistaken
            ' for a continuation of the last material set.
            dataadapterMt = New SQLiteDataAdapter(sqlCommandForWF, estimate.EstimateConnection)

            dataadapterMt.Fill(tempDataTable)
            setOfFieldename = ""

            DataMT = New DataTable
            dataadapterMt = New SQLiteDataAdapter("Select TimeKindID, FullNameWF from Workforce Where SetOfFields = '" & setOfFieldename & "'", estimate.EstimateConnection)
            For index = 0 To tempDataTable.Rows.Count - 1
                _dataRow = tempDataTable.Rows(index)
                If VarColsMinutes.ContainsKey(_dataRow("SetOfFields") & "_KindID") AndAlso (Not IsDBNull(_dataRow("Visible")) OrElse Not IsDBNull(_dataRow("TimeKindID"))) Then
                    ' Unlike the material pass, a set is dropped up front when its cost-per-unit
                    ' column is not part of cost per unit. A set that lacks that column entirely
                    ' is still shown.
                    If Not VarColsMinutes.ContainsKey(_dataRow("SetOfFields") & "_TotalCostPerUnitEstCur") OrElse CBool(VarColsMinutes(_dataRow("SetOfFields") & "_TotalCostPerUnitEstCur").IsPartOfCostPerUnit) Then

                        If setOfFieldename <> _dataRow("SetOfFields") Then
                            DataMT = New DataTable
                            dataadapterMt.SelectCommand.CommandText = "Select TimeKindID, FullNameWF from Workforce Where SetOfFields = '" & _dataRow("SetOfFields").ToString().Replace("'", "''") & "'"
                            dataadapterMt.Fill(DataMT)
                            Dim TotalKeys(0) As DataColumn
                            TotalKeys(0) = DataMT.Columns("TimeKindID")
                            DataMT.PrimaryKey = TotalKeys
                            ' A set with no Workforce definitions is skipped, without closing the
                            ' previous block. The same lookup is repeated for its next row because
                            ' setOfFieldename is not changed.
                            If DataMT.Rows.Count = 0 Then
                                Continue For
                            Else
                                If setOfFieldename <> "" Then
                                    InsertHeader("Total", setOfFieldename)
                                End If
                                InsertHeader("WorkforceHeader")
                                setOfFieldename = _dataRow("SetOfFields")
                                tempColumnDefiner = VarColsMinutes(setOfFieldename & "_KindID")
                                Dim detailLevelKindID = tempColumnDefiner.SetOfFieldNameL
                                SumValues.SetText(RowInGrid - 2, 0, detailLevelKindID)
                            End If
                        End If
                        ' Workforce rows fill four numeric columns: amount in B, time-unit
                        ' quantity in C, unit text in D (left blank when Workforce has no unit),
                        ' and total time in E. The same DivideBy rule applies as for materials.
                        If Not IsDBNull(_dataRow("TimeKindID")) Then
                            Dim CurrentMaterial As String = CStr(_dataRow("TimeKindID"))
                            If CurrentMaterial = "" Then
                                SumValues.SetText(RowInGrid, 0, My.Resources.Summary_WorkforceNotMentioned)
                            Else
                                Dim DataMTRowfound As DataRow = DataMT.Rows.Find(CurrentMaterial)
                                If DataMTRowfound IsNot Nothing AndAlso DataMTRowfound.Item("FullNameWF") <> "" Then
                                    SumValues.SetText(RowInGrid, 0, DataMTRowfound.Item("FullNameWF").ToString)
                                Else
                                    SumValues.SetText(RowInGrid, 0, "[" & CurrentMaterial & "]")
                                End If
                            End If
                            Select Case tempType
                                Case type.EntireEstimate, type.Branch
                                    SetNumberInSheet(RowInGrid, 1, _dataRow("totalAmount") / DivideBy)
                                    SetNumberInSheet(RowInGrid, 2, _dataRow("totalTimeUnit") / DivideBy)
                                    If Not IsDBNull(_dataRow("TimeUnit")) Then SumValues.SetText(RowInGrid, 3, _dataRow("TimeUnit").ToString)
                                    SetNumberInSheet(RowInGrid, 4, _dataRow("totalTime") / DivideBy)
                                Case Else
                                    SetNumberInSheet(RowInGrid, 1, _dataRow("totalAmount"))
                                    SetNumberInSheet(RowInGrid, 2, _dataRow("totalTimeUnit"))
                                    If Not IsDBNull(_dataRow("TimeUnit")) Then SumValues.SetText(RowInGrid, 3, _dataRow("TimeUnit").ToString)
                                    SetNumberInSheet(RowInGrid, 4, _dataRow("totalTime"))
                            End Select
                            RowInGrid += 1
                        End If
                    End If
                End If
            Next
            ' Closes the last workforce block, if any block was opened.
            If setOfFieldename <> "" Then InsertHeader("Total", setOfFieldename)
            '--------Load columns
            Dim SortedSelectedColumnNamesM As SortedList(Of String, String) = Nothing
            Dim SortedSelectedColumnNamesMNoFinal As SortedList(Of String, String) = Nothing

            Dim dicoForCalculation As Dictionary(Of String, Integer) = Nothing
            Dim summaryViews As List(Of Estimate.ViewInfo) = Nothing

            ' Two lists of numeric workforce-table columns decide how custom totals are computed.
            ' NoFinal columns are weighted by QtyPart2s, and the others by QTYPart1s.
            ' dicoForCalculation starts each column at 0, and in the view loop a column is read
            ' only from the view whose index equals its value.
            SortedSelectedColumnNamesM = New SortedList(Of String, String) 'Those for sum on minutes
            SortedSelectedColumnNamesMNoFinal = New SortedList(Of String, String)
            dicoForCalculation = New Dictionary(Of String, Integer)

            For Each ColumnDef In VarColsMinutes.Values
                ' Numeric workforce columns that are part of cost per unit are always summed,
                ' whatever their visibility. Every other column is considered only if it is
                ' visible and positioned in the minutes profile or in the matching VarColsNomen
                ' column.
                If ColumnDef.FromWhichTable = FromWhichTableEnum.WorkforeceTable And ColumnDef.FieldFormat = FieldFormat.NumberFormat And CBool(ColumnDef.IsPartOfCostPerUnit) Then
                    SortedSelectedColumnNamesMNoFinal.Add(ColumnDef.ColumnId, "")
                    dicoForCalculation.Add(ColumnDef.ColumnId, 0)
                Else
                    Dim ColDefOtherSource As QDAPI.ColumnDefiner = VarColsNomen(ColumnDef.ColumnId)

                    ' AndAlso binds tighter than OrElse, so the test reads (minutes profile
                    ' visible and positioned) or (nomenclature profile visible and positioned).
                    If frmEstimate.clUserProfile.GetColumnProfile("M", ColumnDef.ColumnId).Visible AndAlso CBool(ColumnDef.PositionOfField > 0) OrElse _
                         frmEstimate.clUserProfile.GetColumnProfile("N", ColDefOtherSource.ColumnId).Visible AndAlso CBool(ColDefOtherSource.PositionOfField > 0) Then
                        ' Among the visible columns, those that are part of the selling price per
                        ' unit join the QtyPart2s list. Those that only need a sum join the
                        ' QTYPart1s list, and other columns are ignored.
                        If ColumnDef.FromWhichTable = FromWhichTableEnum.WorkforeceTable And ColumnDef.FieldFormat = FieldFormat.NumberFormat And CBool(ColumnDef.IsPartOfSellingPricePerUnit) Then
                            SortedSelectedColumnNamesMNoFinal.Add(ColumnDef.ColumnId, "")
                            dicoForCalculation.Add(ColumnDef.ColumnId, 0)
                        ElseIf ColumnDef.FromWhichTable = FromWhichTableEnum.WorkforeceTable And ColumnDef.FieldFormat = FieldFormat.NumberFormat And ColumnDef.NeedsSum Then
                            SortedSelectedColumnNamesM.Add(ColumnDef.ColumnId, "")
                            dicoForCalculation.Add(ColumnDef.ColumnId, 0)
                        End If

                    End If

                End If
            Next

            'Load data for calculation
            Dim wherestatement As String
            Dim wheredico As String
            Dim sqlCommandForView As String
            Dim viewQuery As String
            Dim secondViewQuery As String

            ' The view filters use the aliases mn and bq, so the conditions built for m and b are
            ' rewritten. Only the alias references are replaced, not the quoted values. baseNumber
            ' keeps its ba alias.
            clause = clause.Replace("substr(m.Freefield", "substr(mn.Freefield")
            clause = clause.Replace(" AND b.BOQTheTaskOwner ", " AND bq.BOQTheTaskOwner ")
            ' Every "m." in the range text is rewritten, turning " AND m.LineNumber >= 3 AND
            ' m.LineNumber <= 9" into the same text with mn.LineNumber.
            minuteNumber = minuteNumber.Replace("m.", "mn.")

            wherestatement = ""
            wheredico = ""
            Select Case tempType
                Case type.EntireEstimate, type.Branch, type.Minute
                    ' Non-Gantt views use the same BoQ prefix, progress statement, line-number,
                    ' internal-article, colour, owner and line-range conditions as the totals
                    ' queries. This keeps the custom column totals consistent with the rows above.
                    wherestatement = " WHERE  bq.BOQHexIndex like '" & significantname & "%' and mn.linenumber > 0 AND mn.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND mn.ReferenceToInternalArticle = '' " & clause & minuteNumber

                Case type.GanttTask
                    Select Case estimate.GanttFeature
                        Case Estimate.EGantt.CentralStrictSummaryinBoQ
                            wherestatement = " WHERE bq.BoQKeyInGantt = '" & descriptionartice & "' and mn.linenumber > 0 AND mn.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND ReferenceToInternalArticle = '' AND mn.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' " & clause
                        ' The CentralPRCSummary view filter combines the two sources of its
                        ' queries: lines allocated to the key, or unallocated lines whose BoQ
                        ' carries the key. AND binds tighter than OR inside the parentheses.
                        Case Estimate.EGantt.CentralPRCSummary
                            wherestatement = " WHERE (Gantt1.KeyInGantt = '" & descriptionartice & "' OR Gantt1.KeyInGantt IS NULL AND bq.BoQKeyInGantt = '" & descriptionartice & "') and mn.linenumber > 0 AND mn.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND ReferenceToInternalArticle = '' AND mn.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' " & clause
                        Case Else
                            wherestatement = " WHERE Gantt1.KeyInGantt = '" & descriptionartice & "' and mn.linenumber > 0 AND mn.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND ReferenceToInternalArticle = '' AND mn.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' " & clause
                    End Select
            End Select

            ' The base-view filter omits the line-number and internal-article conditions. For
            ' non-Gantt scopes it uses baseNumber for the line range, matching the ForBA queries.
            If estimate.DatabaseOfEstimate Then
                Select Case tempType
                    Case type.EntireEstimate, type.Branch, type.Minute
                        wheredico = " WHERE  bq.BOQHexIndex like '" & significantname & "%' AND mn.ProgressStatementItBelongs = " & estimate.ProgressStatement & clause & baseNumber

                    Case type.GanttTask
                        Select Case estimate.GanttFeature
                            Case Estimate.EGantt.CentralStrictSummaryinBoQ
                                wheredico = " WHERE bq.BoQKeyInGantt = '" & descriptionartice & "' AND mn.ProgressStatementItBelongs = " & estimate.ProgressStatement & clause
                            Case Estimate.EGantt.CentralPRCSummary
                                wheredico = " WHERE (Gantt1.KeyInGantt = '" & descriptionartice & "' OR Gantt1.KeyInGantt IS NULL AND bq.BoQKeyInGantt = '" & descriptionartice & "') AND mn.ProgressStatementItBelongs = " & estimate.ProgressStatement & clause
                            Case Else
                                wheredico = " WHERE Gantt1.KeyInGantt = '" & descriptionartice & "' AND mn.ProgressStatementItBelongs = " & estimate.ProgressStatement & clause
                        End Select
                End Select
            End If

            ' When a base database exists, a second set of views named SummaryViewB is created
            ' with the base filter. The loop below indexes summaryViewsBase in step with
            ' summaryViews, so both lists are expected to have the same number of views.
            Dim summaryViewsBase As List(Of Estimate.ViewInfo) = Nothing
            Select Case tempType
                Case type.Minute
                    summaryViews = estimate.CreateMinutesView(0, dicoForCalculation, "SummaryView", 2, 60, False, Nothing, Nothing, 4, False, wherestatement)
                    If estimate.DatabaseOfEstimate Then summaryViewsBase = estimate.CreateMinutesView(0, dicoForCalculation, "SummaryViewB", 2, 60, False, Nothing, Nothing, 4, True, wheredico)
                Case type.Branch, type.EntireEstimate
                    summaryViews = estimate.CreateMinutesView(0, dicoForCalculation, "SummaryView", 2, 60, False, Nothing, Nothing, 5, False, wherestatement)
                    If estimate.DatabaseOfEstimate Then summaryViewsBase = estimate.CreateMinutesView(0, dicoForCalculation, "SummaryViewB", 2, 60, False, Nothing, Nothing, 5, True, wheredico)
                Case type.GanttTask
                    summaryViews = estimate.CreateMinutesView(1, dicoForCalculation, "SummaryView", 2, 60, False, Nothing, Nothing, 5, False, wherestatement)
                    If estimate.DatabaseOfEstimate Then summaryViewsBase = estimate.CreateMinutesView(1, dicoForCalculation, "SummaryViewB", 2, 60, False, Nothing, Nothing, 5, True, wheredico)
            End Select

            Dim resultatForCustomColumn As New Dictionary(Of String, Double)
            Dim resultatForOtherCustomColumn As New Dictionary(Of String, Double)
            Dim index1 As Integer

            For index1 = 0 To summaryViews.Count - 1
                Dim temtablename = summaryViews(index1).ViewName

                ' For each view, one SELECT sums every column assigned to that view, weighting it
                ' by QtyPart2s or QTYPart1s. Trim(",") removes the comma left after the last
                ' column.
                If SortedSelectedColumnNamesM.Count > 0 Or SortedSelectedColumnNamesMNoFinal.Count > 0 Then
                    viewQuery = "SELECT "
                    For Each columnName In SortedSelectedColumnNamesMNoFinal.Keys
                        If dicoForCalculation(columnName) = index1 Then
                            viewQuery += "SUM(QtyPart2s * " & columnName & ") AS " & columnName & ","
                        End If
                    Next

                    For Each columnName In SortedSelectedColumnNamesM.Keys
                        If dicoForCalculation(columnName) = index1 Then
                            viewQuery += "SUM(QTYPart1s * " & columnName & ") AS " & columnName & ","
                        End If

                    Next
                    viewQuery = viewQuery.Trim(",")

                    viewQuery += " FROM " & temtablename & " m "
                    ' With a base database, the same weighted sums are taken from the base view,
                    ' and an outer SUM adds the two single-row results. For example, 100 from the
                    ' minutes view and 40 from the base view give 140.
                    If estimate.DatabaseOfEstimate Then
                        Dim baseViewName = summaryViewsBase(index1).ViewName
                        secondViewQuery = "SELECT "
                        sqlCommandForView = "SELECT "
                        For Each columnName In SortedSelectedColumnNamesMNoFinal.Keys
                            If dicoForCalculation(columnName) = index1 Then
                                secondViewQuery += "SUM(QTYPart2s * " & columnName & ") AS " & columnName & ","
                                sqlCommandForView += "SUM(" & columnName & ") AS " & columnName & ","
                            End If
                        Next
                        For Each columnName In SortedSelectedColumnNamesM.Keys
                            If dicoForCalculation(columnName) = index1 Then
                                secondViewQuery += "SUM(QTYPart1s * " & columnName & ") AS " & columnName & ","
                                sqlCommandForView += "SUM(" & columnName & ") AS " & columnName & ","
                            End If
                        Next
                        secondViewQuery = secondViewQuery.Trim(",")
                        sqlCommandForView = sqlCommandForView.Trim(",")
                        secondViewQuery += " FROM " & baseViewName & " m "
                        sqlCommandForView += " FROM (" & viewQuery & " UNION ALL " & secondViewQuery & ")"
                    Else
                        sqlCommandForView = viewQuery
                    End If

                    tempDataTable = New DataTable
                    Dim secondAdapterToread = New SQLiteDataAdapter(sqlCommandForView, estimate.EstimateConnection)
                    secondAdapterToread.Fill(tempDataTable)
                    ' An aggregate over no rows still returns one row with nulls. Null columns are
                    ' skipped, so they appear in neither result list.
                    If tempDataTable.Rows.Count > 0 Then
                        Dim tmpRow = tempDataTable.Rows(0)
                        For Each Columnname In SortedSelectedColumnNamesMNoFinal.Keys
                            If dicoForCalculation(Columnname) = index1 Then
                                If Not IsDBNull(tmpRow(Columnname)) Then
                                    ' NoFinal columns that are part of cost per unit go to the
                                    ' custom-columns block, which is followed by GrandTotal. All
                                    ' other columns go to the block after GrandTotal.
                                    ' Whole-estimate and branch values are divided by DivideBy, as
                                    ' the totals above are.
                                    If VarColsMinutes(Columnname).IsPartOfCostPerUnit Then
                                        Select Case tempType
                                            Case type.EntireEstimate, type.Branch
                                                resultatForCustomColumn.Add(Columnname, tmpRow(Columnname) / DivideBy)
                                            Case Else
                                                resultatForCustomColumn.Add(Columnname, tmpRow(Columnname))
                                        End Select
                                    Else
                                        Select Case tempType
                                            Case type.EntireEstimate, type.Branch
                                                resultatForOtherCustomColumn.Add(Columnname, tmpRow(Columnname) / DivideBy)
                                            Case Else
                                                resultatForOtherCustomColumn.Add(Columnname, tmpRow(Columnname))
                                        End Select
                                    End If
                                End If

                            End If
                        Next

                        For Each Columnname In SortedSelectedColumnNamesM.Keys
                            If dicoForCalculation(Columnname) = index1 Then
                                If Not IsDBNull(tmpRow(Columnname)) Then
                                    Select Case tempType
                                        Case type.EntireEstimate, type.Branch
                                            resultatForOtherCustomColumn.Add(Columnname, tmpRow(Columnname) / DivideBy)
                                        Case Else
                                            resultatForOtherCustomColumn.Add(Columnname, tmpRow(Columnname))
                                    End Select
                                End If
                            End If
                        Next
                    End If
                End If
            Next
            ' The custom cost columns are written as name and value rows between their own header
            ' and a Total, and they come before GrandTotal.
            If resultatForCustomColumn.Count > 0 Then
                InsertHeader("CustomColumns")
                For Each Columnname In resultatForCustomColumn.Keys
                    SumValues.SetText(RowInGrid, 0, VarColsMinutes(Columnname).ShownName)
                    SetNumberInSheet(RowInGrid, 1, resultatForCustomColumn(Columnname))
                    RowInGrid += 1
                Next
                InsertHeader("Total")
            End If
            InsertHeader("GrandTotal")
            ' Columns outside cost per unit are listed after GrandTotal. A thin bottom border
            ' closes the list, and every row from RowInGrid to the workbook's last row is hidden
            ' so the sheet ends there.
            If resultatForOtherCustomColumn.Count > 0 Then
                InsertHeader("OtherCustomColumns")
                For Each Columnname In resultatForOtherCustomColumn.Keys
                    SumValues.SetText(RowInGrid, 0, VarColsMinutes(Columnname).ShownName)
                    SetNumberInSheet(RowInGrid, 1, resultatForOtherCustomColumn(Columnname))
                    RowInGrid += 1
                Next
                SumWorksheet.Cells(RowInGrid - 1, 0).EntireRow.Borders(BordersIndex.EdgeBottom).Weight = BorderWeight.Thin
                SumWorksheet.Cells(RowInGrid, 0, wbView.ActiveWorkbookSet.MaxRows - 1, 0).EntireRow.Hidden = True

            Else
                ' With no extra columns, hiding starts one row higher, at RowInGrid - 1, so the
                ' row just above the cursor is hidden too.
                SumWorksheet.Cells(RowInGrid - 1, 0, wbView.ActiveWorkbookSet.MaxRows - 1, 0).EntireRow.Hidden = True
            End If
        Catch ex As Exception
            ' Any failure while building the sheet is reported through MyError and not rethrown.
            ' Execution then continues with the time-frame refresh and the sheet reselection
            ' below.
            MyError(ex, True)
        Finally
            ' Matches the BeginUpdate call and runs on every path that reached it, including the
            ' early exit for an empty Gantt key.
            WorkbookView1.EndUpdate()
        End Try
        ' Planner detail fields are recalculated before the time-frame sheets are adapted, but
        ' only when the estimate uses a time frame.
        If estimate.TimeFrameUsed Then estimate.CalculatePlDetailFields()
        ' Time-frame sheets are refreshed for every non-Gantt scope, once for each planner-kind
        ' column that has a set of fields. They receive the original type, not the resolved
        ' tempType.
        If Not tempType = type.GanttTask Then
            For Each plannerColumnDef In VarColsMinutes.Values
                If Not plannerColumnDef.SetOfFields = "" AndAlso plannerColumnDef.HardColumnName = "PlannerKindID" Then
                    Dim setoffieldinfo As QDAPI.Estimate.SetOfFieldInfo = estimate.GetSetOfFieldInfo(plannerColumnDef.SetOfFields)
                    ' The set's data type decides which time-frame sheets are rebuilt. A number
                    ' set gets only total cost. A planner set gets time, material cost, workforce
                    ' cost, total cost and quantity. A workforce set gets time and total cost.
                    Select Case setoffieldinfo.DataType
                        Case Common.EDataType.numberDataType
                            AdaptTimeFrame(type, setoffieldinfo, plannerColumnDef.SetOfFields, TimeFrameSheet.TotalCost)
                        Case Common.EDataType.planner
                            AdaptTimeFrame(type, setoffieldinfo, plannerColumnDef.SetOfFields, TimeFrameSheet.TotalTime)
                            AdaptTimeFrame(type, setoffieldinfo, plannerColumnDef.SetOfFields, TimeFrameSheet.TotalCostForMaterial)
                            AdaptTimeFrame(type, setoffieldinfo, plannerColumnDef.SetOfFields, TimeFrameSheet.TotalCostForWorkForce)
                            AdaptTimeFrame(type, setoffieldinfo, plannerColumnDef.SetOfFields, TimeFrameSheet.TotalCost)
                            AdaptTimeFrame(type, setoffieldinfo, plannerColumnDef.SetOfFields, TimeFrameSheet.TotalQuantity)
                        Case Common.EDataType.workforce
                            AdaptTimeFrame(type, setoffieldinfo, plannerColumnDef.SetOfFields, TimeFrameSheet.TotalTime)
                            AdaptTimeFrame(type, setoffieldinfo, plannerColumnDef.SetOfFields, TimeFrameSheet.TotalCost)
                    End Select
                End If
            Next
        End If
        ' Reselects the sheet that was active on entry, once every sheet has been rebuilt.
        If Not Sht Is Nothing Then Sht.Select()
    End Sub

#End Region
End Class
End Namespace
