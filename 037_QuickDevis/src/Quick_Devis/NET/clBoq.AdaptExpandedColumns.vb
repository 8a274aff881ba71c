' Copies data stored per BOQ task (progress quantities, merging dates and versions, variable,
' document and workbook markers) into the expanded worksheet of the BOQ view. Each loader reads
' rows from the estimate's SQLite connection and turns a task's BOQPosOnScreen into a worksheet
' row by adding one. It then reads column 226 of the condensed worksheet at that row, minus one,
' to get the row written in the expanded sheet. The loaders take a task's hex index, or an empty
' string to refresh every task. On a full refresh they switch calculation to manual and restore
' automatic calculation in their Finally blocks. Writes happen between BeginUpdate/EndUpdate and,
' where the BOQ is unprotected, ProtectBOQ runs in Finally so the sheet is re-protected even on
' failure.
Imports System
Imports System.Data.SQLite
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Drawing
Imports GemBox.Spreadsheet
Imports System.Linq
Imports SO = System.ComponentModel
Imports QDArticle = LorsaTro.Articles
Imports QDVMgtBridge = LorsaTro.ManagementBridge
Imports QDV = Quick_Devis.NET
Imports QDC = LorsaTro.Common
Imports QDVW = LorsaTro.WorkbookView
Imports QFC = MelneRia
Imports QDVS = LorsaTro.Storage
Imports QDVR = LorsaTro.Resources
Imports clGroupMgtNS = LorsaTroGroupManager
Imports clArtMgtNS = SyveVik


Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Charts


Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands

#Region "Columns"


#End Region

#Region "Adapt WBS columns"
    ''' <summary>
    ''' Left-aligns the column only for fields registered in MinutesFields whose ListBox is 5 and
    ''' whose column index is positive, then always hands the same arguments to the calculation
    ''' layer's method of the same name.
    ''' </summary>
    Private Sub AdaptWBSColumnInExpanded(taskindex As String, Column As Integer, constructedColumnID As String)
        Dim fieldtype As QDAPI.ColumnDefiner
        If MinutesFields.ContainsKey(constructedColumnID) And Column > 0 Then
            fieldtype = MinutesFields(constructedColumnID)
            If fieldtype.ListBox = 5 Then
                Dim rg As IRange
                ' The range covers the whole column minus the free area, so formatting never
                ' spills into the free columns.
                rg = GetValidRange(clBoq.ValidRangeType.AllExceptFreeArea, ExpandedWorksheet.Cells(0, Column).EntireColumn)
                Dim b As Boolean
                ' The protection state is saved first so the sheet is protected again only if it
                ' was protected before this change.
                b = ExpandedWorksheet.ProtectContents
                ExpandedWorksheet.Unprotect("")
                ' Inside this branch ListBox is always 5, so the conditional always yields Left
                ' and fieldtype.HAlign is never used here.
                rg.HorizontalAlignment = If(fieldtype.ListBox = 5, SpreadsheetGear.HAlign.Left, fieldtype.HAlign)
                If b Then
                    ExpandedWorksheet.Protect("")
                End If
            End If
        End If
        ' This delegation runs whether or not a local alignment change happened above.
        frmEstimate.EstimateCalc.AdaptWBSColumnInExpanded(taskindex, Column, constructedColumnID)
    End Sub
#End Region

#Region "Adapt Progress"
    '''<summary>Put in the qbe expanded ranges the values of free cols (normally, the quantities) as these values
    '''are placded in the latest Progress Statement BOQ expanded</summary>
    Friend Sub AdaptProgressInExpanded()
        ' Only progress statements are processed; UnprotectBOQ is paired with ProtectBOQ in the
        ' Finally block, so the BOQ is locked again even if a query or copy throws.
        If estimate.IsProgressStatement Then
            frmEstimate.UnprotectBOQ()
            Try
                'We consider here that the two BOQ (report and progress statement) have the same number
                'of tasks
                Dim mapProgressReportRows As New SortedList(Of Double, Dictionary(Of Integer, Integer))
                ' Each entry links one report column to the progress-statement workbook and column
                ' its values are copied from.
                Dim refInReportAndExpandedInProgress As New List(Of ExpandedRefInfo)
                ' Cache of workbooks keyed by progress level, so each level's workbook is loaded
                ' only once even when several columns point to it.
                Dim prgstmWb As New Dictionary(Of Integer, SpreadsheetGear.IWorkbook)
                Dim ProgressLevels = estimate.GetProgressLevels
                ' Maps a task's BoQPosOnScreen in the current statement to its
                ' BoQProgressPosOnscreen, the key shared by all statements.
                Dim rowInReportWhereProgressLevelAtEnd As New Dictionary(Of Integer, Double)
                ' Header rows 6 to 9 of every column from 26 onward describe the field; the
                ' extension in row 7 names the progress statement.
                For Col = 26 To MaxCol
                    'Get the field mnemonic
                    Dim FieldMnemonicFound = estimate.GetFieldMnemonic(ExpandedWorksheet.Cells(7, Col).Text)
                    'Get the progress statement number
                    Dim ExtensionFound As String = estimate.GetExtension(ExpandedWorksheet.Cells(7, Col).Text).Replace("$", "").Replace("_", "-")
                    Dim ProgressFound As Integer = 99
                    If IsNumeric(ExtensionFound) Then
                        ProgressFound = CInt(ExtensionFound)
                        Dim PrgLevel As Integer
                        ' Extensions that are numeric but not in ProgressLevels are skipped, so
                        ' those columns are never filled.
                        If ProgressLevels.ContainsKey(ProgressFound) Then
                            'Initialize the ProgressWorkbook and the column found if not already done
                            PrgLevel = ProgressLevels(ProgressFound)
                            If Not prgstmWb.ContainsKey(PrgLevel) Then
                                Dim progstmt As SpreadsheetGear.IWorkbook = estimate.GetWbsWorkbook2(PrgLevel)
                                prgstmWb.Add(PrgLevel, progstmt)
                            End If
                            Dim RefInRE As New ExpandedRefInfo
                            RefInRE.ColInReport = Col
                            RefInRE.ExpandedWorkbook = prgstmWb(PrgLevel)
                            RefInRE.ProgressStatement = PrgLevel
                            ' The search is made in worksheet 1 of the progress workbook (its
                            ' expanded sheet), using the mnemonics from rows 7 and 8, the text of
                            ' row 9 and whether row 6 contains "W".
                            Dim ColFound = FindColumn(RefInRE.ExpandedWorkbook.Worksheets(1), FieldMnemonicFound, estimate.GetFieldMnemonic(ExpandedWorksheet.Cells(8, Col).Text),
                                                      ExpandedWorksheet.Cells(9, Col).Text,
                                                      ExpandedWorksheet.Cells(6, Col).Text.Contains("W"), False)
                            ' A column not found in the progress workbook is dropped, so nothing
                            ' is copied into or cleared from it later.
                            If ColFound <> -1 Then
                                RefInRE.ColInExpanded = ColFound
                                refInReportAndExpandedInProgress.Add(RefInRE)
                            End If
                        End If
                    End If
                Next
                ' With no matching column there is nothing to copy, so the queries and the row
                ' loop are skipped.
                If prgstmWb.Count > 0 Then
                    'Retrieve a list with the position in report BOQ of tasks and corresponding mapping to progress statement rows
                    Dim sqCmd1 As New SQLiteCommand("Select BoQProgressPosOnscreen,BoQPosOnScreen from BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " Order By BoQPosOnScreen", estimate.EstimateConnection)
                    Dim da1 As New SQLiteDataAdapter(sqCmd1)
                    Dim dt1 As New DataTable()
                    da1.Fill(dt1)
                    mapProgressReportRows = New SortedList(Of Double, Dictionary(Of Integer, Integer))
                    For Each rw1 As DataRow In dt1.Rows
                        ' A zero progress position means the task has no counterpart. The
                        ' SortedList and Dictionary Add calls throw on a repeated key, so
                        ' positions within the statement must be unique.
                        If rw1(0) <> 0 Then
                            mapProgressReportRows.Add(CDbl(rw1(0)), New Dictionary(Of Integer, Integer))
                            rowInReportWhereProgressLevelAtEnd.Add(CInt(rw1(1)), CDbl(rw1(0)))
                        End If
                    Next
                    ' The adapter keeps a reference to sqCmd1, so changing its CommandText is
                    ' enough to run the next query with the same adapter.
                    For Each PrgLevel In prgstmWb.Keys
                        sqCmd1.CommandText = "Select BoQProgressPosOnScreen, BoQPosOnScreen from BoQ Where ProgressStatementItBelongs = " & PrgLevel
                        dt1 = New DataTable()
                        da1.Fill(dt1)
                        For Each rw1 As DataRow In dt1.Rows
                            ' Only positions that exist in the current statement are kept. Each
                            ' position then maps a level to that level's BoQPosOnScreen, and a
                            ' level may appear only once per position.
                            If mapProgressReportRows.ContainsKey(CDbl(rw1(0))) Then
                                mapProgressReportRows(CDbl(rw1(0))).Add(PrgLevel, CInt(rw1(1)))
                            End If
                        Next
                    Next
                    Dim RowsInfo = GetRowsInfo()

                    For Each PgrLvl In prgstmWb.Keys
                        Dim pws As SpreadsheetGear.IWorkbook = prgstmWb(PgrLvl)
                        For rInRep = RowsInfo.FirstRowInCondensed To RowsInfo.LastRowInExpanded
                            ' Column 226 holds the first expanded row plus one; an empty or zero
                            ' cell gives -1 and the row is skipped.
                            Dim ProgressCondensed As Integer = CondensedWorksheet.Cells(rInRep, 226).Value - 1
                            If ProgressCondensed = -1 Then Continue For
                            ' Column 228 gives the task's own expanded row plus one, and column
                            ' 227 the number of expanded rows, used as the copy length.
                            Dim TaskRepExpanded As Integer = CondensedWorksheet.Cells(rInRep, 228).Value - 1
                            Dim rInRepOrder As Integer = CondensedWorksheet.Cells(rInRep, 227).Value
                            ' Subtracting one turns the sheet row back into BoQPosOnScreen, the
                            ' reverse of the +1 offset used by the loaders below.
                            Dim taskPrgs As Integer = rInRep - 1
                            Dim IsProgress As Double = 0
                            If rowInReportWhereProgressLevelAtEnd.ContainsKey(taskPrgs) Then
                                IsProgress = rowInReportWhereProgressLevelAtEnd(taskPrgs)
                            End If
                            ' A copy needs the task to have a progress position, and that position
                            ' to have a row in this level's statement.
                            If IsProgress <> 0 AndAlso mapProgressReportRows.ContainsKey(IsProgress) AndAlso mapProgressReportRows(IsProgress).ContainsKey(PgrLvl) Then
                                'There is a task in the progress statement corresponding to this level
                                Dim rowInProg As Integer = mapProgressReportRows(IsProgress)(PgrLvl)
                                ' The same three columns are read from the progress workbook's
                                ' condensed sheet (worksheet 0) at rowInProg + 1, the same +1
                                ' offset.
                                Dim ProgCond As Integer = pws.Worksheets(0).Cells(rowInProg + 1, 226).Value - 1
                                Dim TaskProgExp As Integer = pws.Worksheets(0).Cells(rowInProg + 1, 228).Value - 1
                                Dim rowprogOrder As Integer = pws.Worksheets(0).Cells(rowInProg + 1, 227).Value
                                For Each foundInfo In refInReportAndExpandedInProgress
                                    If foundInfo.ProgressStatement = PgrLvl Then
                                        'We copy in the qbe expandeds the quantities placed in the remaining rows of the Progress Statement BOQ 
                                        For i As Integer = 0 To Math.Min(rInRepOrder, rowprogOrder) - 1
                                            ExpandedWorksheet.Cells(ProgressCondensed + i, foundInfo.ColInReport).Value = pws.Worksheets(1).Cells(ProgCond + i, foundInfo.ColInExpanded).Value
                                        Next
                                        ' The task row is copied separately unless it is the start
                                        ' row, which the loop already handled at i = 0.
                                        If TaskRepExpanded <> -1 AndAlso TaskRepExpanded <> ProgressCondensed Then
                                            ExpandedWorksheet.Cells(TaskRepExpanded, foundInfo.ColInReport).Value = pws.Worksheets(1).Cells(TaskProgExp, foundInfo.ColInExpanded).Value
                                        End If

                                    End If
                                Next
                            Else
                                'No progress statement corresponds to the level at which we are working
                                'So, we force the ranges copied in the report expanded to be empty, because some tasks can have 
                                'been copied to the report when we build from the previous level.
                                For Each foundInfo In refInReportAndExpandedInProgress
                                    If foundInfo.ProgressStatement = PgrLvl Then
                                        ' The start row is always cleared, even when the expanded
                                        ' row count is 0 or 1.
                                        ExpandedWorksheet.Cells(ProgressCondensed, foundInfo.ColInReport).ClearContents()
                                        ' The loop starts at 1 because the start row was cleared
                                        ' just above.
                                        For i As Integer = 1 To rInRepOrder - 1
                                            ExpandedWorksheet.Cells(ProgressCondensed + i, foundInfo.ColInReport).ClearContents()
                                        Next
                                        If TaskRepExpanded <> -1 AndAlso TaskRepExpanded <> ProgressCondensed Then
                                            ExpandedWorksheet.Cells(TaskRepExpanded, foundInfo.ColInReport).ClearContents()
                                        End If
                                    End If
                                Next

                            End If
                        Next
                    Next

                End If
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End If
    End Sub
#End Region

#Region "Adapt columns taken from the latest progress statement BOQ expanded"
    ''' <summary> Load in the different available columns the content associated to this progress statement</summary>
    Friend Sub AdaptMergingDateInExpanded(taskindex As String)
        ' Fills the merging-date column from the _MergingDate free-column values; nothing happens
        ' when the column is not shown (-1).
        If ColumnMergingDate <> -1 Then
            wbView.BeginUpdate()
            frmEstimate.UnprotectBOQ()
            ' An empty taskindex means a full refresh: the column is emptied first so tasks that
            ' no longer have a value do not keep a stale date.
            If taskindex = "" Then
                Dim RowsInfo = GetRowsInfo()
                ' Two ranges are cleared, the normal rows and the rows after the option header,
                ' leaving the rows between LastNormalRow and OptionHeaderRow untouched.
                ExpandedWorksheet.Cells(RowsInfo.FirstRowInExpanded, ColumnMergingDate, RowsInfo.LastNormalRow, ColumnMergingDate).ClearContents()
                ExpandedWorksheet.Cells(RowsInfo.OptionHeaderRow + 1, ColumnMergingDate, RowsInfo.LastRowInExpanded, ColumnMergingDate).ClearContents()
                ' Calculation is switched to manual only for a full refresh, so many writes don't
                ' trigger recalculation; a single-task update keeps the caller's setting.
                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
            End If
            Try
                ' The statement number is joined into the text; only the task index goes through a
                ' parameter, and only when a single task is refreshed.
                Dim condtx As String = "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BOQPosOnScreen >= 0 AND ColumnID = '_MergingDate'"
                If taskindex <> "" Then
                    condtx &= " AND BOQHexIndex = @TaskIndex"
                End If

                Dim sqCmd1 As New SQLiteCommand("Select BOQPosOnScreen, NumericValues from BOQ b Inner Join DataBoQFreeCols d ON b.RowID = d.IDInBoQ " & condtx & " Order By BOQPosOnScreen", estimate.EstimateConnection)
                If taskindex <> "" Then sqCmd1.Parameters.AddWithValue("@TaskIndex", taskindex)
                Dim da1 As New SQLiteDataAdapter(sqCmd1)
                Dim dt1 As New DataTable()
                da1.Fill(dt1)
                Dim RowInExpanded As Integer
                Dim RowInCondensed As Integer
                Dim DateValue As Date
                For Each rw1 As DataRow In dt1.Rows
                    ' BOQPosOnScreen is zero-based while worksheet rows are offset by one, so
                    ' position 0 reads row 1 of the condensed sheet.
                    RowInExpanded = rw1("BOQPosOnScreen") + 1
                    With DetailedValues
                        RowInCondensed = CondensedWorksheet.Cells(RowInExpanded, 226).Value - 1
                        ' The stored number is a Julian day; it is converted to a Date and then to
                        ' an OLE Automation serial, which is what the worksheet shows as a date.
                        DateValue = QDAPI.Common.DateTimeFromJulianDay(CDbl(rw1("NumericValues")), 0)
                        ' SetNumber goes through DetailedValues, the raw value access of the
                        ' expanded sheet, writing the number without touching formatting.
                        .SetNumber(RowInCondensed, ColumnMergingDate, DateValue.ToOADate)
                    End With
                Next
            Finally
                frmEstimate.ProtectBOQ()
                ' Automatic calculation is restored only when this call switched it to manual.
                If taskindex = "" Then
                    wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
                End If
                wbView.EndUpdate()
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Same flow as the merging-date loader, but reads the _MergingVersion text value and writes it
    ''' as text into the merging-version column.
    ''' </summary>
    Friend Sub AdaptMergingVersionInExpanded(taskindex As String)
        If ColumnMergingVersion <> -1 Then
            wbView.BeginUpdate()
            frmEstimate.UnprotectBOQ()
            If taskindex = "" Then
                Dim RowsInfo = GetRowsInfo()
                ExpandedWorksheet.Cells(RowsInfo.FirstRowInExpanded, ColumnMergingVersion, RowsInfo.LastNormalRow, ColumnMergingVersion).ClearContents()
                ExpandedWorksheet.Cells(RowsInfo.OptionHeaderRow + 1, ColumnMergingVersion, RowsInfo.LastRowInExpanded, ColumnMergingVersion).ClearContents()
                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
            End If
            Try
                Dim condtx As String = "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BOQPosOnScreen >= 0 AND ColumnID = '_MergingVersion'"
                If taskindex <> "" Then
                    condtx &= " AND BOQHexIndex = @TaskIndex"
                End If

                Dim sqCmd1 As New SQLiteCommand("Select BOQPosOnScreen, TextValue from BOQ b Inner Join DataBoQFreeCols d ON b.RowID = d.IDInBoQ " & condtx & " Order By BOQPosOnScreen", estimate.EstimateConnection)
                If taskindex <> "" Then sqCmd1.Parameters.AddWithValue("@TaskIndex", taskindex)
                Dim da1 As New SQLiteDataAdapter(sqCmd1)
                Dim dt1 As New DataTable()
                da1.Fill(dt1)
                Dim RowInExpanded As Integer
                Dim RowInCondensed As Integer
                Dim TextValue As String
                For Each rw1 As DataRow In dt1.Rows
                    RowInExpanded = rw1("BOQPosOnScreen") + 1
                    With DetailedValues
                        RowInCondensed = CondensedWorksheet.Cells(RowInExpanded, 226).Value - 1
                        ' The text is written as stored, through DetailedValues.SetText, at the
                        ' expanded row found through column 226.
                        TextValue = rw1("TextValue")
                        .SetText(RowInCondensed, ColumnMergingVersion, TextValue)
                    End With
                Next
            Finally
                frmEstimate.ProtectBOQ()
                If taskindex = "" Then
                    wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
                End If
                wbView.EndUpdate()
            End Try
        End If
    End Sub


    ''' <summary> Load in the different available columns the content associated to this progress statement</summary>
    Friend Sub AdaptHasWBSVariablesInExpanded(taskindex As String)
        ' Runs only when the column is shown and the main form's Version is at least 40; otherwise
        ' the column is left as it is.
        If ColumnHasWBSVariables <> -1 AndAlso estimate.MyAPI.Mainform.Version >= 40 Then 'The column WBS variables is only active when version 4+ works
            wbView.BeginUpdate()
            frmEstimate.UnprotectBOQ()
            If taskindex = "" Then
                Dim RowsInfo = GetRowsInfo()
                ExpandedWorksheet.Cells(RowsInfo.FirstRowInExpanded, ColumnHasWBSVariables, RowsInfo.LastNormalRow, ColumnHasWBSVariables).ClearContents()
                ExpandedWorksheet.Cells(RowsInfo.OptionHeaderRow + 1, ColumnHasWBSVariables, RowsInfo.LastRowInExpanded, ColumnHasWBSVariables).ClearContents()
                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
            End If
            Try
                ' Any task with at least one local variable with a non-empty name is selected; the
                ' join is on LocalVars.IDInWBS rather than on the free-column table.
                Dim condtx As String = "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQPosOnScreen >= 0 AND d.VarName <> ''"
                If taskindex <> "" Then
                    condtx &= " AND b.BOQHexIndex = @TaskIndex"
                End If

                ' A task with several variables returns several rows, which only write the same
                ' "x" again to the same cell.
                Dim sqCmd1 As New SQLiteCommand("Select b.BOQPosOnScreen from BOQ b Inner Join LocalVars d ON b.RowID = d.IDInWBS " & condtx & " Order By b.BOQPosOnScreen", estimate.EstimateConnection)
                If taskindex <> "" Then sqCmd1.Parameters.AddWithValue("@TaskIndex", taskindex)
                Dim da1 As New SQLiteDataAdapter(sqCmd1)
                Dim dt1 As New DataTable()
                da1.Fill(dt1)
                Dim RowInExpanded As Integer
                Dim RowInCondensed As Integer
                For Each rw1 As DataRow In dt1.Rows
                    RowInExpanded = rw1("BOQPosOnScreen") + 1
                    With DetailedValues
                        RowInCondensed = CondensedWorksheet.Cells(RowInExpanded, 226).Value - 1
                        ' The mark "x" goes through StoreTextInExpandedCell rather than
                        ' DetailedValues directly.
                        StoreTextInExpandedCell(RowInCondensed, ColumnHasWBSVariables, "x")
                    End With
                Next
            Finally
                frmEstimate.ProtectBOQ()
                If taskindex = "" Then
                    wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
                End If
                wbView.EndUpdate()
            End Try
        End If
    End Sub

    ''' <summary> Load in the different available columns the content associated to this progress statement</summary>
    Friend Sub AdaptHasVariablesWorkbookInExpanded(taskindex As String)
        ' Same version gate and flow as the WBS-variables loader, but tasks are selected by a
        ' _VariablesWorkbook entry in DataBoqFreeCols.
        If ColumnVariablesWorkbook <> -1 AndAlso estimate.MyAPI.Mainform.Version >= 40 Then 'The column WBS variables is only active when version 4+ works
            wbView.BeginUpdate()
            frmEstimate.UnprotectBOQ()
            If taskindex = "" Then
                Dim RowsInfo = GetRowsInfo()
                ExpandedWorksheet.Cells(RowsInfo.FirstRowInExpanded, ColumnVariablesWorkbook, RowsInfo.LastNormalRow, ColumnVariablesWorkbook).ClearContents()
                ExpandedWorksheet.Cells(RowsInfo.OptionHeaderRow + 1, ColumnVariablesWorkbook, RowsInfo.LastRowInExpanded, ColumnVariablesWorkbook).ClearContents()
                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
            End If
            Try
                Dim condtx As String = "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.BOQPosOnScreen >= 0 AND d.ColumnID = '_VariablesWorkbook'"
                If taskindex <> "" Then
                    condtx &= " AND b.BOQHexIndex = @TaskIndex"
                End If

                Dim sqCmd1 As New SQLiteCommand("Select b.BOQPosOnScreen from BOQ b Inner Join DataBoqFreeCols d ON b.RowID = d.IDInBoq " & condtx & " Order By b.BOQPosOnScreen", estimate.EstimateConnection)
                If taskindex <> "" Then sqCmd1.Parameters.AddWithValue("@TaskIndex", taskindex)
                Dim da1 As New SQLiteDataAdapter(sqCmd1)
                Dim dt1 As New DataTable()
                da1.Fill(dt1)
                Dim RowInExpanded As Integer
                Dim RowInCondensed As Integer
                For Each rw1 As DataRow In dt1.Rows
                    RowInExpanded = rw1("BOQPosOnScreen") + 1
                    With DetailedValues
                        RowInCondensed = CondensedWorksheet.Cells(RowInExpanded, 226).Value - 1
                        StoreTextInExpandedCell(RowInCondensed, ColumnVariablesWorkbook, "x")
                    End With
                Next
            Finally
                frmEstimate.ProtectBOQ()
                If taskindex = "" Then
                    wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
                End If
                wbView.EndUpdate()
            End Try
        End If
    End Sub

    ''' <summary> Load in the different available columns the content associated to this progress statement</summary>
    Friend Sub AdaptDocumentInExpanded(taskindex As String)
        ' Marks tasks having a _Document entry with "x". Unlike the loaders above, it neither
        ' unprotects the BOQ nor clears the column on a full refresh, so only cells of matching
        ' tasks are written.
        If ColumnDocument <> -1 Then
            wbView.BeginUpdate()

            If taskindex = "" Then
                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
            End If
            Try
                ' Only the presence of a matching row matters; the selected TextValue is not used
                ' when writing the mark.
                Dim condtx As String = "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BOQPosOnScreen >= 0 AND ColumnID = '_Document'"
                If taskindex <> "" Then
                    condtx &= " AND BOQHexIndex = @TaskIndex"
                End If

                Dim sqCmd1 As New SQLiteCommand("Select BOQPosOnScreen, TextValue from BOQ b Inner Join DataBoQFreeCols d ON b.RowID = d.IDInBoQ " & condtx & " Order By BOQPosOnScreen", estimate.EstimateConnection)
                If taskindex <> "" Then sqCmd1.Parameters.AddWithValue("@TaskIndex", taskindex)
                Dim da1 As New SQLiteDataAdapter(sqCmd1)
                Dim dt1 As New DataTable()
                da1.Fill(dt1)
                Dim RowInExpanded As Integer
                Dim RowInCondensed As Integer
                For Each rw1 As DataRow In dt1.Rows
                    RowInExpanded = rw1("BOQPosOnScreen") + 1
                    With DetailedValues
                        RowInCondensed = CondensedWorksheet.Cells(RowInExpanded, 226).Value - 1
                        StoreTextInExpandedCell(RowInCondensed, ColumnDocument, "x")
                    End With
                Next
            Finally
                If taskindex = "" Then
                    wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
                End If
                wbView.EndUpdate()
            End Try
        End If
    End Sub

    ''' <summary> Load in the different available columns the content associated to this progress statement</summary>
    Friend Sub AdaptWorkbookInExpanded(taskindex As String)
        ' Same flow as the document loader, for _Workbook entries: no change to protection, no
        ' clearing, and "x" written only for matching tasks.
        If ColumnWorkbook <> -1 Then
            wbView.BeginUpdate()
            If taskindex = "" Then
                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
            End If
            Try
                Dim condtx As String = "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BOQPosOnScreen >= 0 AND ColumnID = '_Workbook'"
                If taskindex <> "" Then
                    condtx &= " AND BOQHexIndex = @TaskIndex"
                End If

                Dim sqCmd1 As New SQLiteCommand("Select BOQPosOnScreen, TextValue from BOQ b Inner Join DataBoQFreeCols d ON b.RowID = d.IDInBoQ " & condtx & " Order By BOQPosOnScreen", estimate.EstimateConnection)
                If taskindex <> "" Then sqCmd1.Parameters.AddWithValue("@TaskIndex", taskindex)
                Dim da1 As New SQLiteDataAdapter(sqCmd1)
                Dim dt1 As New DataTable()
                da1.Fill(dt1)
                Dim RowInExpanded As Integer
                Dim RowInCondensed As Integer
                For Each rw1 As DataRow In dt1.Rows
                    RowInExpanded = rw1("BOQPosOnScreen") + 1
                    With DetailedValues
                        RowInCondensed = CondensedWorksheet.Cells(RowInExpanded, 226).Value - 1
                        StoreTextInExpandedCell(RowInCondensed, ColumnWorkbook, "x")
                    End With
                Next
            Finally
                If taskindex = "" Then
                    wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
                End If
                wbView.EndUpdate()
            End Try
        End If
    End Sub

#End Region

End Class

End Namespace
