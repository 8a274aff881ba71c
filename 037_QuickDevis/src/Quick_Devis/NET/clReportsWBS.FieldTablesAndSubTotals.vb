' Builds the grand-total and free-area parts of a WBS report sheet, loads the field tables and
' optional tree-structure lookup for call-off contracts, validates special-column insertion, and
' turns marked sheet rows into live sub-total formulas. InitFieldTables fills the field datatables
' and TreeStructureDic, running CallOffContractChecks on the way. GetNativeFieldPositions finds
' the native WBS columns by their row-7 mnemonics, and ImplementSubTotals takes that result to
' write SUMIF formulas. FillGrandTotals and InsertFreeArea both take the current row by reference,
' advance it past what they insert, and let clPageBreak.PagerNext choose the next row.
Imports LorsaTroAPI, QDVUserAPI, QDVAnalytics

Imports System
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System.Data
Imports System.Data.SQLite
Imports System.Collections
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

Imports Microsoft.Office.Interop

Imports GemBox.Spreadsheet

Imports Quick_Devis.NET
Imports MelneRia
Namespace Quick_Devis.NET
Partial Public Class clReportsWBS
    Inherits clReports
    Implements IEditColumns

#Region " Een variabelen "

    ' Structure die alle rij-info bevat.

#End Region

    ''' <summary>
    ''' Inserts rows at CurrentRow and lets InsertGrandTotals fill them. CurrentRow is then moved
    ''' past the totals and on through PagerNext, so the caller continues below them.
    ''' </summary>
    Protected Overrides Sub FillGrandTotals(ByRef CurrentRow As Integer)
        ' Voeg 2 rijen in tussen de subtotal en de eindtotalen.
        ExpandedWorksheet.Cells(CurrentRow, 0, CurrentRow + 2, 0).EntireRow.Insert()

        ' Plaats de eindtotalen.
        CurrentRow += InsertGrandTotals(CurrentRow)

        ' We willen het toplevel totaalgedeelte insluiten. Ook al in
        ' Excel, Word, ...
        ExpandedWorksheet.Cells(CurrentRow - 3, HeaderRow1).Value = "<START_TOTAL_AREA>"
        ' Both markers are counted back from the advanced CurrentRow, so they frame the rows
        ' InsertGrandTotals returned. They go in column HeaderRow1, where the free-area markers
        ' also go.
        ExpandedWorksheet.Cells(CurrentRow - 1, HeaderRow1).Value = "<END_TOTAL_AREA>"

        ' PagerNext gets the last written row (CurrentRow - 1), not the next free one, and its
        ' result becomes the new CurrentRow.
        CurrentRow = clPageBreak.PagerNext(CurrentRow - 1, clPageBreak.ETypeOfRows.NormalRows, ReportSettings)

        ' The workbook is recalculated so the formulas in the inserted totals show values before
        ' anything reads them.
        wbView.ActiveWorkbookSet.Calculate()
    End Sub

    ''' <summary>
    ''' Copies the free-area rows from ExpandedWBSWorksheet into the report at currentrow, together
    ''' with their values, formats, column widths and row heights, marks and locks them, and
    ''' advances currentrow past them.
    ''' </summary>
    Protected Overrides Sub InsertFreeArea(ByRef currentrow As Integer)

        Dim LastCol As Integer

        ' Voeg een vrije zone toe als dit nodig is.
        If ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes Then
            ' Minutes reports never get a free area, and currentrow stays unchanged.
            Exit Sub
        End If

        ' Kolom 2 is vanaf Excel 2007 niet meer de laatste kolom.
        LastCol = clPageBreak.HiddenSheet.UsedRange.Column + clPageBreak.HiddenSheet.UsedRange.ColumnCount - 1

        ' A size of zero or less means there is no free area, so nothing is written and currentrow
        ' is not moved.
        If RowInfoWBS.FreeAreaSize <= 0 Then
            Exit Sub
        End If

        ' Several rows get START and END markers on the first and last row. A single row gets one
        ' FREE_AREA marker. For example, with FreeAreaSize 3 at row 40 the markers land on rows 40
        ' and 42.
        If RowInfoWBS.FreeAreaSize > 1 Then
            ExpandedWorksheet.Cells(currentrow, HeaderRow1).Value = "<START_FREE_AREA>"
            ExpandedWorksheet.Cells(currentrow + RowInfoWBS.FreeAreaSize - 1, HeaderRow1).Value = "<END_FREE_AREA>"
        Else
            ExpandedWorksheet.Cells(currentrow, HeaderRow1).Value = "<FREE_AREA>"
        End If
        ' The rows are locked before the copy; the lock affects editing only once the sheet is
        ' protected.
        ExpandedWorksheet.Range(currentrow, 0, currentrow + RowInfoWBS.FreeAreaSize - 1, 0).EntireRow.Locked = True

        ' Only columns 26 through LastCol are copied, so the columns left of 26 keep what the
        ' report already holds.
        ExpandedWBSWorksheet.Cells(RowInfoWBS.FreeArea, 26, RowInfoWBS.FreeArea + RowInfoWBS.FreeAreaSize - 1, LastCol) _
            .Copy(ExpandedWorksheet.Cells(currentrow, 26, currentrow + RowInfoWBS.FreeAreaSize - 1, LastCol), PasteType.All, PasteOperation.None, False, False)
        ' A second copy of the same range with PasteType.ColumnWidths is needed because
        ' PasteType.All does not carry column widths.
        ExpandedWBSWorksheet.Cells(RowInfoWBS.FreeArea, 26, RowInfoWBS.FreeArea + RowInfoWBS.FreeAreaSize - 1, LastCol) _
            .Copy(ExpandedWorksheet.Cells(currentrow, 26, currentrow + RowInfoWBS.FreeAreaSize - 1, LastCol), PasteType.ColumnWidths, PasteOperation.None, False, False)

        ' Row heights are copied one row at a time. Row FreeArea + i of the source sets row
        ' currentrow + i of the report.
        For i As Integer = 0 To RowInfoWBS.FreeAreaSize - 1
            ExpandedWorksheet.Cells(currentrow + i, 0).EntireRow.RowHeight =
                ExpandedWBSWorksheet.Cells(RowInfoWBS.FreeArea + i, 0).RowHeight
        Next i

        ' Once advanced, currentrow - 1 is the last free-area row. PagerNext gets that row with
        ' the FreeArea row type and returns the row to use next.
        currentrow += RowInfoWBS.FreeAreaSize
        currentrow = clPageBreak.PagerNext(currentrow - 1, clPageBreak.ETypeOfRows.FreeArea, ReportSettings)

    End Sub

    ''' <summary>
    ''' Minutes reports keep their own last-used profile file, separate from all other report types.
    ''' </summary>
    Protected Overrides ReadOnly Property LastUsedReportProfile As String
        Get
            Select Case WantedReportType
                Case clReportSettings.ReportTypes.Minutes
                    Return "LastUsedReportProfileMinutes.pfl"
                Case Else
                    Return "LastUsedReportProfile.pfl"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Only shows warnings for call-off contract reports with detailed rows. It never stops the
    ''' report; each condition found just adds one more message box.
    ''' </summary>
    Private Sub CallOffContractChecks()
        If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract Then
            If ReportSettings.MustReportDetailedrows Then
                ' Counts BoQ rows of the current progress statement that have a forced mode other
                ' than zero. The scalar is checked for Nothing and DBNull before CInt.
                Dim CheckForforcedAndCoc As New SQLiteCommand("Select Count(*) From BoQ Where BoQForcedMode <> 0 AND ProgressStatementItBelongs = @ProgressStatement",
                                                              estimate.EstimateConnection)
                CheckForforcedAndCoc.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                Dim result As Object
                result = CheckForforcedAndCoc.ExecuteScalar()
                If result IsNot Nothing Then
                    If Not IsDBNull(result) Then
                        If CInt(result) > 0 Then
                            ' "In a call-off contract, you cannot  have forced prices intermingled with unit prices."
                            MsgBox(My.Resources.Resources.COCAndForcedPrices, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                        End If
                    End If
                End If

                ' The same command object is reused with new SQL. The @ProgressStatement parameter
                ' stays bound, so it still filters on the current statement. A row whose hex index
                ' differs from its parent link counts as a linked task.
                CheckForforcedAndCoc.CommandText = "Select Count(*) From BoQ Where ProgressStatementItBelongs = @ProgressStatement" &
                                                              " AND BoQHexIndex <> BoQLinkedToParent"
                result = CheckForforcedAndCoc.ExecuteScalar()
                If result IsNot Nothing Then
                    If Not IsDBNull(result) Then
                        If CInt(result) > 0 Then
                            MsgBox(My.Resources.Resources.COCAndLinkedTasks, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                        End If
                    End If
                End If
                ' These two checks read estimate settings, not the database, so they run whatever
                ' the queries returned.
                If estimate.TargetHandling Then
                    MsgBox(My.Resources.Resources.COCAndTargetHandling, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                End If
                If estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.ConsolidatedForfaitaryFees) OrElse
                    estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.ForfaitaryFeesFirst) Then
                    ' "In a call-off contract you cannot have the automatic compensation  in the Calculation Flags."
                    MsgBox(My.Resources.Resources.COCAndAutomaticCompensation, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the user-field and WBS-field datatables for ExpandedWorksheet, runs the call-off
    ''' contract warnings, then builds TreeStructureSheet and TreeStructureDic when the report calls
    ''' for a tree structure.
    ''' </summary>
    Protected Overrides Sub InitFieldTables()
        UserFieldsDatatable = estimate.GetDataTableToLoadUserColsOfExpandedBoQ(ExpandedWorksheet, True, Userfields, UserfieldsView, "", "", False, "", "", "", Nothing)
        WBSFieldsDatatable = estimate.GetDataTableToLoadWBSColsOfExpandedBoQ(ExpandedWorksheet, WBSFields)

        'Contract specific check: if there are forced prices => give a warning that these will not be taken into account
        '                         if there are links => give warning that links will be broken

        CallOffContractChecks()

        ' Both are reset first, so a report that is not a call-off contract, or whose lookup
        ' fails, ends with them as Nothing rather than holding last run's tree.
        TreeStructureSheet = Nothing
        TreeStructureDic = Nothing
        ' The tree lookup is skipped when the estimate's IDIQ mode is GenerateDatabase.
        If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso
            estimate.IdiqMode <> QDAPI.Estimate.IdiqModeKind.GenerateDatabase Then
            If ReportSettings.ReportCoCWithDatabase Then
                'Find the databases used in the minutes and get the tree information from the first database and use this later for all databases
                Dim BoqCommand As New SQLiteCommand("Select count(*), DatabasePath,DatabaseSource from Minutes Where ProgressStatementItBelongs = @ProgressStatement" _
                                              & " AND DatabasePath <> 0 AND DatabaseSource <> '' AND LineSellingPricePerUnit > 0 Group by DatabasePath,DatabaseSource",
                                              estimate.EstimateConnection)
                ' The grouped query returns one row per distinct DatabasePath and DatabaseSource
                ' pair among minutes lines with a positive unit selling price, so the row count is
                ' the number of databases referenced.
                BoqCommand.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                Dim BoqDAdapter As New SQLiteDataAdapter(BoqCommand)
                Dim BoqDataTable As New DataTable()
                BoqDAdapter.Fill(BoqDataTable)
                ' Only exactly one referenced database yields a tree. Zero or several only give a
                ' warning, and TreeStructureSheet stays Nothing.
                Select Case BoqDataTable.Rows.Count
                    Case 0
                        MsgBox(String.Format(My.Resources.Resources.NoReferencesToDatabases, Chr(13) & Chr(10)), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                    Case 1
                        ' Item(1) is the DatabasePath column and Item(2) the DatabaseSource
                        ' column, because the count takes position 0.
                        Dim DatabasePath As Integer = BoqDataTable.Rows(0).Item(1)
                        Dim DatabaseSource As String = BoqDataTable.Rows(0).Item(2).ToString
                        Dim DataBaseAlreadyOpen As Boolean = False
                        ' The full path is the folder from GetDatabasePath for the stored path
                        ' number, followed by the source file name.
                        Dim ReportDatabasePath As String = estimate.MyAPI.GetDatabasePath(DatabasePath, False, False) & DatabaseSource
                        Dim ReportArticleDatabase As QDAPI.ArticleDatabase = Nothing
                        ' A database already open in the API is found by comparing paths through
                        ' CaseTrim, so it is reused rather than opened a second time.
                        For Each AdABase As QDAPI.ArticleDatabase In estimate.MyAPI.ArticleDatabases
                            If CaseTrim(AdABase.FullPathToDb) = CaseTrim(ReportDatabasePath) Then
                                DataBaseAlreadyOpen = True
                                ReportArticleDatabase = AdABase
                                Exit For
                            End If
                        Next
                        If Not DataBaseAlreadyOpen Then
                            ' Any error while opening is swallowed. ReportArticleDatabase then
                            ' stays Nothing and the check below reports it.
                            Try
                                ReportArticleDatabase = estimate.MyAPI.OpenArticleDatabase(ReportDatabasePath, False, False)
                            Catch ex As Exception
                            End Try
                        End If
                        ' Exit Sub skips building TreeStructureDic, which stays Nothing from the
                        ' reset above.
                        If ReportArticleDatabase Is Nothing Then
                            MsgBox(String.Format(My.Resources.Resources.CannotOpenReferredDatabase, ReportDatabasePath), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                            Exit Sub
                        End If
                        ' The bound read from the database is stored in
                        ' TreeStructureBoundFromDbase, separate from TreeStructureBound, which the
                        ' view is given below.
                        ReportSettings.TreeStructureBoundFromDbase = ReportArticleDatabase.GetTechnicalInformation.TreeStructureBoundOn
                        Dim myTreeTableWorkbookView As New clTreeTableWorkbookView(ReportArticleDatabase, ReportSettings.ReportLanguage)
                        myTreeTableWorkbookView.TreeStructureBound = ReportSettings.TreeStructureBound
                        myTreeTableWorkbookView.LoadTreeTable(-1)
                        TreeStructureSheet = myTreeTableWorkbookView.GetExportWorkSheet
                        ' Only a database that was opened here is closed; one that was already
                        ' open is left to its owner.
                        If Not DataBaseAlreadyOpen Then
                            ReportArticleDatabase.Close()
                        End If
                    Case Else
                        MsgBox(String.Format(My.Resources.Resources.MultipleReferencesToDatabases, Chr(13) & Chr(10), BoqDataTable.Rows.Count), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                End Select
            ElseIf ReportSettings.ReportCoCWithTable Then
                ' For the table option the tree comes from clPageBreak.TreeStructureSheet instead
                ' of an article database, and is loaded the same way.
                Dim myTreeTableWorkbookView As New clTreeTableWorkbookView(clPageBreak.TreeStructureSheet, ReportSettings.ReportLanguage)
                myTreeTableWorkbookView.TreeStructureBound = ReportSettings.TreeStructureBound
                myTreeTableWorkbookView.LoadTreeTable(-1)
                TreeStructureSheet = myTreeTableWorkbookView.GetExportWorkSheet
            End If
        End If
        If TreeStructureSheet IsNot Nothing Then
            TreeStructureDic = New SortedList(Of String, String)
            ' Row 0 is skipped as the header. Column 0 gives the key and column 1 the value, read
            ' as displayed text. With a duplicate key the first row wins, and the SortedList keeps
            ' the keys in order.
            For i As Integer = 1 To TreeStructureSheet.UsedRange.RowCount - 1
                If Not TreeStructureDic.ContainsKey(TreeStructureSheet.Cells(i, 0).Text) Then
                    TreeStructureDic.Add(TreeStructureSheet.Cells(i, 0).Text, TreeStructureSheet.Cells(i, 1).Text)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only the BoQ header article-totals context needs a refill.
    ''' </summary>
    Protected Overrides Function RefillRequired() As Boolean

        If GetContext(False) = QDAPI.Common.Context.BoQ_Header_Article_Totals Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns the column ID to insert, or an empty string when insertion must not go ahead. That
    ''' happens with no estimate form, a selection wider than one column, a cancelled dialog, or an
    ''' ID already present.
    ''' </summary>
    Protected Overrides Function CheckInsertionOfSpecialColumn(ColumnID As String) As String
        If frmEstimate Is Nothing Then Return ""

        If wbView.RangeSelection.ColumnCount > 1 Then
            MsgBox(My.Resources.Resources.SpecialColumnsOnlyWhenSingleColumnSelected, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
            Return ""
        End If

        ' The generic "_Special" ID is replaced by the mnemonic chosen in the dialog, so the
        ' duplicate check below compares the real ID.
        If ColumnID = "_Special" Then

            Dim myfrm As New frmSpecialColumn(frmEstimate.ContextMenuBoqHeaders.Location)

            If myfrm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ColumnID = myfrm.Mnemonic
            Else
                Return ""
            End If

        End If

        ' Only columns from 26 to MaxCol whose context is a special column are compared, using the
        ' ID held in header row 7.
        For CurrentCol As Integer = 26 To MaxCol
            If GetContextOfCol(ExpandedWorksheet, CurrentCol, False) = QDAPI.Common.Context.BoQ_ExpandedBoQ_SpecialColumn _
                AndAlso ExpandedWorksheet.Cells(7, CurrentCol).Value = ColumnID Then
                MsgBox(My.Resources.Resources.SpecialColumnAlreadyExists, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                ' Instead of adding a duplicate, the existing column is unhidden and selected so
                ' the user sees it. The sheet is unprotected only for that change and then
                ' protected again.
                Unprotect()
                ExpandedWorksheet.Cells(7, CurrentCol).EntireColumn.Hidden = False
                wbView.RangeSelection = ExpandedWorksheet.Cells(7, CurrentCol).EntireColumn
                Protect()

                Return ""
            End If
        Next

        Return ColumnID

    End Function

    ''' <summary>
    ''' Scans header row 7 from column 26 onward and records the column index of each native WBS
    ''' mnemonic found. A field not found keeps the structure's default value, and
    ''' ImplementSubTotals only acts on positions greater than 0. If a mnemonic appears twice, the
    ''' later column wins.
    ''' </summary>
    Private Function GetNativeFieldPositions(ByRef SourceSheet As IWorksheet) As NativeFieldPositions
        Dim NativeFieldPositions As New NativeFieldPositions
        ' The upper bound is UsedRange.ColumnCount - 1, which reaches the last used column only
        ' when the used range starts at column 0.
        For fldC As Integer = 26 To SourceSheet.UsedRange.ColumnCount - 1
            Select Case SourceSheet.Cells(7, fldC).Text
                Case "WBS_Description"
                    NativeFieldPositions.WBS_Description = fldC
                Case "WBS_Quantity"
                    NativeFieldPositions.WBS_Quantity = fldC
                Case "WBS_CostPerUnit"
                    NativeFieldPositions.WBS_CostPerUnit = fldC
                Case "WBS_CostTotal"
                    NativeFieldPositions.WBS_CostTotal = fldC
                Case "WBS_Incidence"
                    NativeFieldPositions.WBS_Incidence = fldC
                Case "WBS_SellingPriceBeforeCoeffPerUnit"
                    NativeFieldPositions.WBS_SellingPriceBeforeCoeffPerUnit = fldC
                Case "WBS_SellingPriceBeforeCoeffTotal"
                    NativeFieldPositions.WBS_SellingPriceBeforeCoeffTotal = fldC
            End Select
        Next
        Return NativeFieldPositions
    End Function

    ''' <summary>
    ''' Walks rows EndRow up to StartRow and writes sub-total formulas into quantity, cost,
    ''' selling-price and user sum columns. The target is each row whose column 17 holds its own
    ''' column-2 value. The formulas sum the rows between it and the nearest row above with that
    ''' same column-2 value.
    ''' </summary>
    Private Sub ImplementSubTotals(ByRef SourceSheet As IWorksheet, StartRow As Integer, EndRow As Integer, NativeFieldPositions As NativeFieldPositions, ThisReportHasMinutes As Boolean, ForTotal As Boolean)
        Dim IsSummaryOrLumpSum As Boolean
        Dim HexIndex As Integer
        Const AddedOne As Integer = 1
        ' The walk goes bottom-up, so each candidate row looks upward for its matching row.
        For RowIX1 As Integer = EndRow To StartRow Step -1
            IsSummaryOrLumpSum = False
            ' Column 1 holds a numeric row type. Type 1 without minutes, or type 2 with minutes,
            ' counts as summary or lump sum and gets no formulas.
            If IsNumeric(SourceSheet.Cells(RowIX1, 1).Value) Then
                If (Not ThisReportHasMinutes And SourceSheet.Cells(RowIX1, 1).Value = 1) _
                      Or (ThisReportHasMinutes And SourceSheet.Cells(RowIX1, 1).Value = 2) Then
                    IsSummaryOrLumpSum = True
                End If
            End If
            If IsSummaryOrLumpSum = False AndAlso IsNumeric(SourceSheet.Cells(RowIX1, 2).Value) Then
                HexIndex = CInt(SourceSheet.Cells(RowIX1, 2).Value)
                ' A row is a candidate only when column 17 equals its own column-2 value,
                ' HexIndex.
                If IsNumeric(SourceSheet.Cells(RowIX1, 17).Value) AndAlso SourceSheet.Cells(RowIX1, 17).Value = HexIndex Then
                    ' With ForTotal the upward search runs to row 0; otherwise it stops at
                    ' StartRow.
                    For RowIX2 As Integer = RowIX1 - 1 To If(ForTotal, 0, StartRow) Step -1
                        'For general part then we need a merge of these jobs within a minutes
                        'This we can do if the previous task is from the same type and from the same source
                        'Intercalaires, general and  temp jobs can have this
                        If ThisReportHasMinutes And ForTotal = False Then
                            ' In minutes mode, outside totals, each type-2 row passed on the way
                            ' up gets HexIndex + 1 in column 17. That is the value the SUMIF
                            ' criteria below match on column R, so these rows join the sum.
                            If IsNumeric(SourceSheet.Cells(RowIX2, 1).Value) Then
                                If SourceSheet.Cells(RowIX2, 1).Value = 2 Then
                                    'Transpose parent number one up
                                    SourceSheet.Cells(RowIX2, 17).Value = HexIndex + 1

                                End If
                            End If
                        End If
                        ' The first row above with the same column-2 value closes the range. Its
                        ' column 17 is emptied, and row RowIX1 gets the formulas.
                        If IsNumeric(SourceSheet.Cells(RowIX2, 2).Value) AndAlso SourceSheet.Cells(RowIX2, 2).Value = HexIndex Then
                            SourceSheet.Cells(RowIX2, 17).Value = ""
                            Dim myColQ As String
                            Dim myColCT As String
                            Dim myColCPU As String
                            ' The cost formulas are written only when the quantity, unit-cost and
                            ' total-cost columns were all found. Otherwise the cost cells of the
                            ' row are left as they are.
                            If NativeFieldPositions.WBS_CostTotal > 0 And NativeFieldPositions.WBS_CostPerUnit > 0 And NativeFieldPositions.WBS_Quantity > 0 Then
                                myColQ = GetSpreadsheetLetters(NativeFieldPositions.WBS_Quantity)
                                myColCPU = GetSpreadsheetLetters(NativeFieldPositions.WBS_CostPerUnit)
                                myColCT = GetSpreadsheetLetters(NativeFieldPositions.WBS_CostTotal)
                                ' RowIX1 + "1" adds numerically, turning the 0-based index into a
                                ' 1-based row. For example, with RowIX1 20, RowIX2 15, HexIndex 4,
                                ' quantity in AC and total in AE, this gives
                                ' =IF(ISBLANK(AC21),"",SUMIF(R16:R20,5,AE16:AE20)), which covers
                                ' rows RowIX2 to RowIX1-1.
                                SourceSheet.Cells(RowIX1, NativeFieldPositions.WBS_CostPerUnit).Formula =
                                                  String.Format("=IF(ISBLANK({0}{2}){6}""""{6}SUMIF(R{4}:R{3}{6}{5}{6}{1}{4}:{1}{3}))", myColQ, myColCT, RowIX1 + 1.ToString, RowIX1.ToString, RowIX2 + 1.ToString, HexIndex + 1.ToString, QDAPI.Common.ListSeparator)
                                ' With the example above this gives 0 for a text quantity, the
                                ' children's SUMIF total for a blank quantity, and otherwise unit
                                ' cost times quantity.
                                SourceSheet.Cells(RowIX1, NativeFieldPositions.WBS_CostTotal).Formula =
                                                  String.Format("=IF(ISTEXT({0}{3}){7}0{7}IF(ISBLANK({0}{3}){7}SUMIF(R{5}:R{4}{7}{6}{7}{1}{5}:{1}{4}){7}{2}{3}*{0}{3}))", myColQ, myColCT, myColCPU, RowIX1 + 1.ToString, RowIX1.ToString, RowIX2 + 1.ToString, HexIndex + 1.ToString, QDAPI.Common.ListSeparator)
                                ' A transparent quantity is cleared so the cell is blank, which
                                ' makes the total take the plain children sum instead of a
                                ' product.
                                If SourceSheet.Cells(RowIX1, NativeFieldPositions.WBS_Quantity).Font.Color = Colors.Transparent Then
                                    SourceSheet.Cells(RowIX1, NativeFieldPositions.WBS_Quantity).Value = ""
                                End If
                                ' The unit-cost and quantity cells take the total cell's font
                                ' colour, so a quantity that was transparent becomes visible like
                                ' the total.
                                SourceSheet.Cells(RowIX1, NativeFieldPositions.WBS_CostPerUnit).Font.Color = SourceSheet.Cells(RowIX1, NativeFieldPositions.WBS_CostTotal).Font.Color
                                SourceSheet.Cells(RowIX1, NativeFieldPositions.WBS_Quantity).Font.Color = SourceSheet.Cells(RowIX1, NativeFieldPositions.WBS_CostTotal).Font.Color
                            End If

                            ' The selling-price-before-coefficient columns get the same pair of
                            ' formulas as cost, built from the same quantity column.
                            If NativeFieldPositions.WBS_SellingPriceBeforeCoeffTotal > 0 And NativeFieldPositions.WBS_SellingPriceBeforeCoeffPerUnit > 0 And NativeFieldPositions.WBS_Quantity > 0 Then
                                Dim myColSPBCPU As String
                                Dim myColSPBCT As String
                                myColQ = GetSpreadsheetLetters(NativeFieldPositions.WBS_Quantity)
                                myColSPBCPU = GetSpreadsheetLetters(NativeFieldPositions.WBS_SellingPriceBeforeCoeffPerUnit)
                                myColSPBCT = GetSpreadsheetLetters(NativeFieldPositions.WBS_SellingPriceBeforeCoeffTotal)
                                SourceSheet.Cells(RowIX1, NativeFieldPositions.WBS_SellingPriceBeforeCoeffPerUnit).Formula =
                                                        String.Format("=IF(ISBLANK({0}{2}){6}""""{6}SUMIF(R{4}:R{3}{6}{5}{6}{1}{4}:{1}{3}))", myColQ, myColSPBCT, RowIX1 + 1.ToString, RowIX1.ToString, RowIX2 + 1.ToString, HexIndex + 1.ToString, QDAPI.Common.ListSeparator)
                                SourceSheet.Cells(RowIX1, NativeFieldPositions.WBS_SellingPriceBeforeCoeffTotal).Formula =
                                                        String.Format("=IF(ISTEXT({0}{3}){7}0{7}IF(ISBLANK({0}{3}){7}SUMIF(R{5}:R{4}{7}{6}{7}{1}{5}:{1}{4}){7}{2}{3}*{0}{3}))", myColQ, myColSPBCT, myColSPBCPU, RowIX1 + 1.ToString, RowIX1.ToString, RowIX2 + 1.ToString, HexIndex + 1.ToString, QDAPI.Common.ListSeparator)
                                If SourceSheet.Cells(RowIX1, NativeFieldPositions.WBS_Quantity).Font.Color = Colors.Transparent Then
                                    SourceSheet.Cells(RowIX1, NativeFieldPositions.WBS_Quantity).Value = ""
                                End If
                                SourceSheet.Cells(RowIX1, NativeFieldPositions.WBS_SellingPriceBeforeCoeffPerUnit).Font.Color = SourceSheet.Cells(RowIX1, NativeFieldPositions.WBS_SellingPriceBeforeCoeffTotal).Font.Color
                                SourceSheet.Cells(RowIX1, NativeFieldPositions.WBS_Quantity).Font.Color = SourceSheet.Cells(RowIX1, NativeFieldPositions.WBS_SellingPriceBeforeCoeffTotal).Font.Color
                            End If

                            'Deal with user fields needing a sum
                            'Get the last column
                            For fldC As Integer = 26 To SourceSheet.UsedRange.ColumnCount - 1
                                'State of the column
                                Dim cntxt As String
                                ' Header rows describe each column: row 0 holds the context, row 2
                                ' an "x" for the wanted status, row 3 the column type, and row 4
                                ' the model formula.
                                cntxt = SourceSheet.Cells(0, fldC).Text
                                'If it is a user column
                                If cntxt = "User" Then
                                    'Is it of the wanted status
                                    If SourceSheet.Cells(2, fldC).Text = "x" Then
                                        Dim ColumnType As String = SourceSheet.Cells(3, fldC).Text
                                        ' For a Sum user column, row RowIX1 gets the SUMIF of that
                                        ' column over the same rows, times the quantity, or times
                                        ' 1 when the quantity is blank, and 0 when the quantity is
                                        ' text. The quantity letter is taken even when
                                        ' WBS_Quantity was not found.
                                        If ColumnType.StartsWith("Sum") Then
                                            ' This is a sum field
                                            SourceSheet.Cells(RowIX1, fldC).Formula =
                                                String.Format("=IF(ISTEXT({0}{1}){5}0{5}SUMIF(R{3}:R{2}{5}{4}{5}{6}{3}:{6}{2})*IF(ISBLANK({0}{1}){5}1{5}{0}{1}))",
                                                              GetSpreadsheetLetters(NativeFieldPositions.WBS_Quantity),
                                                              RowIX1 + AddedOne.ToString,
                                                              RowIX1.ToString,
                                                              RowIX2 + AddedOne.ToString,
                                                              HexIndex + AddedOne.ToString,
                                                              QDAPI.Common.ListSeparator,
                                                              GetSpreadsheetLetters(fldC))
                                        ElseIf ColumnType.StartsWith("Formula") Then
                                            'We just copy the formula

                                            SourceSheet.Range(4, fldC, 4, fldC).Copy(SourceSheet.Range(RowIX1, fldC, RowIX1, fldC), PasteType.FormulasAndNumberFormats, PasteOperation.None, False, False)

                                        End If

                                    End If
                                End If
                            Next
                            ' Unlocking the quantity cell lets the user still edit the sub-total
                            ' quantity once the sheet is protected.
                            If NativeFieldPositions.WBS_Quantity > 0 Then
                                'When columns are hidden createcoc may hide them in a child, then it must not unlock and lock again.
                                SourceSheet.Range(RowIX1, NativeFieldPositions.WBS_Quantity).Locked = False
                            End If
                            ' Only the nearest matching row above is used. The search stops so
                            ' that rows further up are neither cleared nor changed.
                            Exit For
                        End If
                    Next
                End If
            End If
        Next
    End Sub

End Class
End Namespace
