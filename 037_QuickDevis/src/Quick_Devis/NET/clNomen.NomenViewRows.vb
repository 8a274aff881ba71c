' Builds the temporary SQLite tables and views that feed the nomenclature grid, then writes
' grouped rows into the spreadsheet. CreateNomenViewFromNomenView2 copies the current progress
' statement's rows from the NomenView2 tables into NomenView$n temp tables. It then exposes them
' as one temp view, inner-joined on KeyForJoin when there are several tables, with a parallel "B"
' set. AddRowsFromDataTables walks a grouped DataTable and writes a header row when the order
' value changes. For each row it calls FillSystemInfoInGroupedRow and FillVisibleColumnsInRow,
' then colours and locks the row and returns the next free row. Expand and RefreshGroupRow copies
' read NomenclaturesTemp1, so that table must be filled before the view is rebuilt.
Imports System.Data.SQLite
Imports QDAPI.Estimate
Imports LorsaTro.Common
Imports QDAPI
Imports QDAPI.Common
Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Public Class clNomen
    Implements MelneRia.IEditColumns




    ''' <summary>
    ''' Views and ViewsBase are used only for their counts, and table n of a set is read from
    ''' NomenView2$n. When a set has a single table, its rows are read from NomenView2 itself, with
    ''' no $1 suffix. The resulting temp view keeps the name NomenView, or NomenView plus "B" for
    ''' the base set.
    ''' </summary>
    Private Sub CreateNomenViewFromNomenView2(addType As AddType, Cmd As SQLiteCommand, HandleNorm As Boolean, HandleBase As Boolean, Views As List(Of QDAPI.Estimate.ViewInfo), ViewsBase As List(Of QDAPI.Estimate.ViewInfo))
        Dim SelectionCriteria As String
        Dim ColumnList As String
        Dim JoinTable As String
        Dim ColumnListBase As String
        Dim JoinTableBase As String
        Dim strAdd As String
        Dim bHandleOneTable As Boolean

        ' Taken when every set being handled has exactly one table. Each enabled
        ' branch below then builds only its $1 table, and the method returns before the
        ' multi-table join code runs.
        If (Not HandleNorm OrElse Views.Count = 1) AndAlso (Not HandleBase OrElse ViewsBase.Count = 1) Then
            bHandleOneTable = True
            strAdd = ""
            ' strAdd is only filled for DetailView, and only when the reference column comes from
            ' the CS table. Single quotes in the task index are doubled for the SQL literal, so
            ' ab'c becomes 'ab''c'.
            Select Case ViewType
                Case QDAPI.Estimate.ViewType.DetailView
                    If VarColsNomen.ContainsKey(ReferenceColumnID) AndAlso VarColsNomen(ReferenceColumnID).FromWhichTable = QDAPI.FromWhichTableEnum.CSTable Then
                        strAdd = " AND " & ReferenceColumnID & " = '" & Replace(ActualTaskIndex, "'", "''") & "'"
                    End If
            End Select

            'Een formule view bestaande uit maar 1 tabel
            If HandleNorm Then
                Cmd.CommandText = "Drop table if exists " & NomenView & "$1"
                Cmd.ExecuteNonQuery()
                ' Expand and RefreshGroupRow keep only rows whose taskindex and linenumber pair is
                ' listed in NomenclaturesTemp1. Every other add type copies the whole progress
                ' statement.
                If addType = clNomen.AddType.Expand Or addType = clNomen.AddType.RefreshGroupRow Then
                    Cmd.CommandText = "Create temp table " & NomenView & "$1 as Select m.* from " & NomenView2 & " m Inner Join NomenclaturesTemp1 n" & _
                 " ON m.taskindex = n.taskindex and m.linenumber = n.linenumber " & _
                                    "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & strAdd
                Else
                    Cmd.CommandText = "Create temp table " & NomenView & "$1 as Select * from " & NomenView2 & " " & _
                          "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & strAdd
                End If

                Cmd.ExecuteNonQuery()
                ' Only a Normal add tries to drop a table named NomenView, and any error from that
                ' drop is swallowed so the view rebuild below still runs.
                Try
                    If addType = clNomen.AddType.Normal Then
                        Cmd.CommandText = "DROP TABLE IF EXISTS " & NomenView
                        Cmd.ExecuteNonQuery()
                    End If
                Catch ex As Exception
                End Try
                ' The view is dropped and recreated after the copy so that it selects from the
                ' fresh $1 table.
                Cmd.CommandText = "DROP VIEW IF EXISTS " & NomenView
                Cmd.ExecuteNonQuery()
                Cmd.CommandText = "CREATE TEMP VIEW " & NomenView & " as Select * From " & NomenView & "$1"
                Cmd.ExecuteNonQuery()
            End If
            ' The base set mirrors the norm set with "B" inserted before each suffix. Unlike the
            ' norm branch, it never tries to drop a table named NomenView B.
            If HandleBase Then
                Cmd.CommandText = "Drop table if exists " & NomenView & "B" & "$1"
                Cmd.ExecuteNonQuery()
                If addType = clNomen.AddType.Expand Or addType = clNomen.AddType.RefreshGroupRow Then
                    Cmd.CommandText = "Create temp table " & NomenView & "B" & "$1 as Select m.* from " & NomenView2 & "B" & " m Inner Join NomenclaturesTemp1 n" & _
                    " ON m.taskindex = n.taskindex and m.linenumber = n.linenumber " & _
                        "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & strAdd
                Else
                    Cmd.CommandText = "Create temp table " & NomenView & "B" & "$1 as Select * from " & NomenView2 & "B" & " " & _
                          "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & strAdd
                End If

                Cmd.ExecuteNonQuery()
                Cmd.CommandText = "DROP VIEW IF EXISTS " & NomenView & "B"
                Cmd.ExecuteNonQuery()
                Cmd.CommandText = "CREATE TEMP VIEW " & NomenView & "B" & " as Select * From " & NomenView & "B$1"
                Cmd.ExecuteNonQuery()
            End If
            ' Returning here means the filter and colour criteria built below are never applied to
            ' single-table views.
            Return
        Else
            bHandleOneTable = False
        End If

        ' SelectionCriteria is applied only to the final joined views, not to the $n copies. For
        ' the nomenclatures view, only the NotFastPriced and NotPriced filters add a clause, taken
        ' from GetWhereClauseForValueFields.
        SelectionCriteria = ""
        Select Case ViewType
            Case QDAPI.Estimate.ViewType.NomenclaturesView
                Select Case frmEstimate.NomenclaturesFilter1
                    Case QDAPI.Estimate.NomenFilterIDs.NotFastPriced, QDAPI.Estimate.NomenFilterIDs.NotPriced
                        SelectionCriteria = " WHERE " & GetWhereClauseForValueFields()
                End Select
            Case QDAPI.Estimate.ViewType.DetailView
                SelectionCriteria = " WHERE " & ReferenceColumnID & " = '" & Replace(ActualTaskIndex, "'", "''") & "'"
        End Select

        ' The colour filter is appended with AND when a clause already exists. For example,
        ' DetailView with colour 5 gives " WHERE <ref> = 'x' AND LineColor = 5".
        If frmEstimate.NomenclaturesColor <> 0 Then
            If SelectionCriteria = "" Then
                SelectionCriteria = " WHERE LineColor = " & CInt(frmEstimate.NomenclaturesColor)
            Else
                SelectionCriteria = SelectionCriteria & " AND LineColor = " & CInt(frmEstimate.NomenclaturesColor)
            End If

        End If

        ' The key columns are taken from $1 alone so they appear once in the joined select; the
        ' copies in each table are stripped at the Replace below.
        ColumnList = NomenView & "$1.KeyForJoin, " & NomenView & "$1.TaskIndex, " & NomenView & "$1.LineNumber"
        JoinTable = " FROM " & NomenView & "$1"

        If HandleNorm Then
            'Alle relevante tabellen samenvoegen tot EN View
            For ctr As Integer = 1 To Views.Count

                ' Each table n is dropped and recopied from NomenView2$n, with the same
                ' NomenclaturesTemp1 restriction used in the one-table path.
                Cmd.CommandText = "Drop table if exists " & NomenView & "$" & ctr.ToString
                Cmd.ExecuteNonQuery()
                If addType = clNomen.AddType.Expand Or addType = clNomen.AddType.RefreshGroupRow Then
                    Cmd.CommandText = "Create temp table " & NomenView & "$" & ctr.ToString & " as Select m.* from " & NomenView2 & "$" & ctr.ToString & " m Inner Join NomenclaturesTemp1 n" & _
                " ON m.taskindex = n.taskindex and m.linenumber = n.linenumber WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement 'Bewaar Gantt layers
                Else
                    Cmd.CommandText = "Create temp table " & NomenView & "$" & ctr.ToString & " as Select * from " & NomenView2 & "$" & ctr.ToString & " " & _
                    "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement 'Bewaar Gantt layers
                End If

                Cmd.ExecuteNonQuery()


                Dim strColumns As String

                strColumns = estimate.GetAllColumnsFromTable(NomenView & "$" & ctr.ToString, True)

                ' Each pattern only matches a name written with a leading space and a trailing
                ' comma, so the key and statement columns are removed only where the returned list
                ' has that shape.
                strColumns = strColumns.Replace(" ProgressStatementItBelongs,", "").Replace(" KeyForJoin,", "").Replace(" TaskIndex,", "").Replace(" LineNumber,", "").Replace(" KeyForJoin1,", "")

                ColumnList = ColumnList & ", " & strColumns
                ' Tables 2 to n are inner-joined to $1, so a row reaches the view only if its
                ' KeyForJoin exists in every table. With three tables this gives FROM V$1 INNER
                ' JOIN V$2 ON V$1.KeyForJoin = V$2.KeyForJoin INNER JOIN V$3 ON V$1.KeyForJoin =
                ' V$3.KeyForJoin.
                If ctr > 1 Then
                    JoinTable = JoinTable & " INNER JOIN " & NomenView & "$" & ctr & " ON " & NomenView & "$1.KeyForJoin = " & NomenView & "$" & ctr & ".KeyForJoin"
                End If
            Next

            Try
                If addType = clNomen.AddType.Normal Then
                    Cmd.CommandText = "DROP TABLE IF EXISTS " & NomenView

                    Cmd.ExecuteNonQuery()

                End If
            Catch ex As Exception
            End Try

            Cmd.CommandText = "DROP VIEW IF EXISTS " & NomenView
            Cmd.ExecuteNonQuery()
            ' The view selects the three key columns from $1, then each table's remaining columns
            ' in table order, filtered by SelectionCriteria.
            Cmd.CommandText = "CREATE TEMP VIEW " & NomenView & " as Select " & ColumnList & " " & JoinTable & SelectionCriteria
            Cmd.ExecuteNonQuery()
        End If

        If HandleBase Then
            ' The base columns and joins are built the same way as the norm ones but on the "B"
            ' names. The same SelectionCriteria text is reused, with its column names left
            ' unqualified.
            ColumnListBase = NomenView & "B" & "$1.KeyForJoin, " & NomenView & "B" & "$1.TaskIndex, " & NomenView & "B" & "$1.LineNumber"
            JoinTableBase = " FROM " & NomenView & "B" & "$1"

            'Alle relevante tabellen samenvoegen tot EN View
            For ctr As Integer = 1 To ViewsBase.Count

                Cmd.CommandText = "Drop table if exists " & NomenView & "B" & "$" & ctr.ToString
                Cmd.ExecuteNonQuery()
                If addType = clNomen.AddType.Expand Or addType = clNomen.AddType.RefreshGroupRow Then
                    Cmd.CommandText = "Create temp table " & NomenView & "B" & "$" & ctr.ToString & " as Select m.* from " & NomenView2 & "B" & "$" & ctr.ToString & " m Inner Join NomenclaturesTemp1 n" & _
                " ON m.taskindex = n.taskindex and m.linenumber = n.linenumber " & _
                "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement
                Else
                    Cmd.CommandText = "Create temp table " & NomenView & "B" & "$" & ctr.ToString & " as Select * from " & NomenView2 & "B" & "$" & ctr.ToString & " " & _
                    "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement
                End If
                Cmd.ExecuteNonQuery()

                Dim strColumns As String

                strColumns = estimate.GetAllColumnsFromTable(NomenView & "B" & "$" & ctr.ToString, True)

                strColumns = strColumns.Replace(" ProgressStatementItBelongs,", "").Replace(" KeyForJoin,", "").Replace(" TaskIndex,", "").Replace(" LineNumber,", "").Replace(" KeyForJoin1,", "")

                ColumnListBase = ColumnListBase & ", " & strColumns
                If ctr > 1 Then
                    JoinTableBase = JoinTableBase & " INNER JOIN " & NomenView & "B" & "$" & ctr & " ON " & NomenView & "B" & "$1.KeyForJoin = " & NomenView & "B" & "$" & ctr & ".KeyForJoin"
                End If
            Next

            Cmd.CommandText = "DROP VIEW IF EXISTS " & NomenView & "B"
            Cmd.ExecuteNonQuery()
            Cmd.CommandText = "CREATE TEMP VIEW " & NomenView & "B" & " as Select " & ColumnListBase & " " & JoinTableBase & SelectionCriteria
            Cmd.ExecuteNonQuery()
        End If
    End Sub

    ''' <summary>
    ''' Writes one grid row per GroupedRows row, starting at Startrow, and returns the next free row
    ''' index. If GroupedRows is empty, Startrow comes back unchanged. Through ValueToShow, the
    ''' caption of the last header written is passed back to the caller.
    ''' </summary>
    Private Function AddRowsFromDataTables(Startrow As Integer, addType As AddType, SelectMatchingRow As Boolean, OrderBy As String, GroupedRows As DataTable, DetailRows As DataTable, ByRef ValueToShow As String) As Integer

        Dim row As Integer
        Dim drow As DataRow
        Dim NumOfRows As Integer
        Dim ctr As Integer
        Dim tableColumnNames As SortedList
        Dim QtyInMinutesCol As Integer
        Dim FormulaForQtyCol As Integer
        Dim ActualRow, PreviousRow As Integer
        Dim OrderByColumn As String
        Dim OrderByColumnOinGantt As String
        Dim lGanttCtr As Integer
        Dim ActualCol As String
        Dim TestValue As String

        row = Startrow
        If GroupedRows.Rows.Count > 0 Then
            ' A key-only set of the DataTable's column names, used by FillVisibleColumnsInRow to
            ' decide which grid columns have data to read.
            tableColumnNames = New SortedList
            For ctr = 0 To GroupedRows.Columns.Count - 1
                tableColumnNames.Add(GroupedRows.Columns(ctr).ColumnName, Nothing)
            Next

            'Enkele kolom indexen opzoeken
            QtyInMinutesCol = VarColsNomen("QuantityInMinutes").PositionOfField
            ' FormulaForQtyCol stays -1 unless formula-on-quantity handling is enabled and the
            ' column is defined; -1 tells FillVisibleColumnsInRow not to lock it.
            FormulaForQtyCol = -1
            If estimate.mustHandleFormulaOnQuantity AndAlso VarColsNomen.ContainsKey("FORMULA_FOR_QUANTITY") Then
                FormulaForQtyCol = VarColsNomen("FORMULA_FOR_QUANTITY").PositionOfField
            End If
            PreviousRow = -1
            ActualRow = Startrow
            OrderByColumn = OrderBy
            OrderByColumnOinGantt = OrderBy
            ' In the Gantt view a group change is detected on KeyInGantt, while the caption shown
            ' comes from TaskInGantt.
            If ViewType = QDAPI.Estimate.ViewType.GanttticView Then
                OrderByColumn = "KeyInGantt"
                OrderByColumnOinGantt = "TaskInGantt"
            End If
            lGanttCtr = 0

            ActualCol = ""
            TestValue = ""
            For ctr = 0 To GroupedRows.Rows.Count - 1
                drow = GroupedRows.Rows(ctr)
                NumOfRows = drow("NumOfRows")

                ' Header rows are only written during a Normal add; expands and refreshes fill
                ' data rows only.
                If addType = clNomen.AddType.Normal Then
                    ' The first row always gets a header, and ActualCol is seeded with the same
                    ' value TestValue will compute, so the change test below does not fire again
                    ' for that row.
                    If row = Startrow Then
                        If OrderByColumn = "" Then
                            ActualCol = ""
                        ElseIf Microsoft.VisualBasic.IsDBNull(drow.Item(OrderByColumn)) Then
                            ActualCol = My.Resources.Resources.General_SymbolNA
                        Else
                            ' Values are uppercased, so the grouping comparison ignores case;
                            ' "abc" and "ABC" stay in one group. A DBNull value becomes the NA
                            ' symbol, so empty values form a group of their own.
                            ActualCol = drow.Item(OrderByColumn).ToString.ToUpper
                        End If

                        If OrderByColumnOinGantt = "" Then
                            ValueToShow = ""
                        ElseIf Microsoft.VisualBasic.IsDBNull(drow.Item(OrderByColumnOinGantt)) Then
                            ValueToShow = My.Resources.Resources.General_SymbolNA
                        Else
                            ValueToShow = drow.Item(OrderByColumnOinGantt)
                            If ValueToShow = "<Multi>" Then
                                ValueToShow = My.Resources.Resources.Gantt_Multiple
                            End If
                        End If


                        FillHeaderRow(ValueToShow, row, drow)
                    End If

                    If OrderByColumn = "" Then
                        TestValue = ""
                    ElseIf Microsoft.VisualBasic.IsDBNull(drow.Item(OrderByColumn)) Then
                        TestValue = My.Resources.Resources.General_SymbolNA
                    Else
                        TestValue = drow.Item(OrderByColumn).ToString.ToUpper
                    End If
                    ' On a group change in the flat modes, the previous caption is first written
                    ' into the description column of the row above, before ValueToShow is replaced
                    ' by the new one.
                    If TestValue <> ActualCol Then

                        Select Case NomenclaturesMode
                            Case QDAPI.Estimate.NomenModeIds.AllFlat, QDAPI.Estimate.NomenModeIds.ArticlesFlat
                                If ColDesc > -1 Then
                                    Cells.SetText(row - 1, ColDesc, ValueToShow)
                                End If
                        End Select



                        If OrderByColumnOinGantt = "" Then
                            ValueToShow = ""
                        ElseIf Microsoft.VisualBasic.IsDBNull(drow.Item(OrderByColumnOinGantt)) Then
                            ValueToShow = My.Resources.Resources.General_SymbolNA
                        Else
                            ValueToShow = drow.Item(OrderByColumnOinGantt)
                            If ValueToShow = "<Multi>" Then
                                ValueToShow = My.Resources.Resources.Gantt_Multiple
                            End If
                        End If

                        FillHeaderRow(ValueToShow, row, drow)
                        ActualCol = TestValue
                    End If
                End If
                ' The returned row is the last one the call occupied. When it is beyond row, the
                ' advance at the end of the loop continues after it.
                ActualRow = FillSystemInfoInGroupedRow(addType, SelectMatchingRow, DetailRows, row, lGanttCtr, drow)

                FillVisibleColumnsInRow(addType, row, tableColumnNames, QtyInMinutesCol, FormulaForQtyCol, drow)
                ' QDV_Type 2 rows are coloured as subcontractor rows; every other type is coloured
                ' as a norm row.
                Dim RowType As DBidx = If(CInt(drow.Item("QDV_Type")) = 2, DBidx.SubContractor, DBidx.Norm)
                Dim Grp As GroupIdx = GroupIdx.Detailrow

                ' Hidden column 1003 drives the colour group: 2 means a group row. A value of 1
                ' with the minus symbol in column 0 means an exit row, which for a QDV_Type 2 row
                ' also switches RowType to SubContractorExit.
                If Cells.Item(row, 1003).Number = 2 Then
                    Grp = GroupIdx.Group
                ElseIf Cells.Item(row, 1003).Number = 1 Then
                    If Cells.Item(row, 0).Text = My.Resources.Resources.General_SymbolMinus Then
                        Grp = GroupIdx.Exit_
                        RowType = If(CInt(drow.Item("QDV_Type")) = 2, DBidx.SubContractorExit, DBidx.Norm)
                    End If
                End If
                ColorFieldsInRow(row, RowType, Grp)

                ' When grouping or sorting by Reference, two consecutive rows with the same
                ' non-empty reference are compared cell by cell. Only article differentiator
                ' columns unlocked in both rows are compared, and any cell that differs is painted
                ' yellow.
                If frmEstimate.NomenclaturesGroupBy = "Reference" Or
            frmEstimate.NomenclaturesSortBy = "Reference" Then
                    If ColReference >= 0 AndAlso PreviousRow > -1 Then
                        If Not Cells(row, ColReference) Is Nothing AndAlso Not Cells(PreviousRow, ColReference) Is Nothing Then
                            If Cells(row, ColReference).Text <> "" AndAlso Cells(PreviousRow, ColReference).Text <> "" AndAlso Cells(row, ColReference).Text = Cells(PreviousRow, ColReference).Text Then
                                For Col As Integer = 1 To MaxCol
                                    If VarInfoOnPosition.ContainsKey(Col) AndAlso VarColsNomen.ContainsKey(VarInfoOnPosition(Col).ColumnID) AndAlso VarColsNomen(VarInfoOnPosition(Col).ColumnID).DifferentiatorForArticles AndAlso Not wsheet.Cells(row, Col).Locked AndAlso Not wsheet.Cells(PreviousRow, Col).Locked Then
                                        'indien waarden verschillen -> op geel 
                                        If wsheet.Cells(row, Col).ValueType <> wsheet.Cells(PreviousRow, Col).ValueType OrElse wsheet.Cells(row, Col).Value <> wsheet.Cells(PreviousRow, Col).Value Then
                                            ' Two text values that differ only in leading spaces
                                            ' are not flagged. This matters because descriptions
                                            ' can be indented with spaces in
                                            ' FillVisibleColumnsInRow; for example "   abc" and
                                            ' "abc" count as equal.
                                            If wsheet.Cells(row, Col).ValueType <> SpreadsheetGear.ValueType.Text OrElse wsheet.Cells(PreviousRow, Col).ValueType <> SpreadsheetGear.ValueType.Text OrElse wsheet.Cells(row, Col).Value.ToString.TrimStart <> wsheet.Cells(PreviousRow, Col).Value.ToString.TrimStart Then
                                                wsheet.Cells(row, Col).Interior.Color = Colors.Yellow
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
                ' Locking is applied after colouring and value filling, so it acts on the row's
                ' final contents.
                Lockreturnfields(row)
                PreviousRow = row
                If ActualRow > row Then
                    row = ActualRow + 1
                Else
                    row = row + 1
                End If

            Next
        End If
        Return row

    End Function

    ''' <summary>
    ''' Fills every visible column position of one grid row. A column with a formula entry gets a
    ''' formula, a column present in the DataTable gets its value or a placeholder, and any other
    ''' column is left untouched.
    ''' </summary>
    Private Sub FillVisibleColumnsInRow(addType As AddType, ActualRow As Integer, tableColumnNames As SortedList, QtyInMinutesCol As Integer, FormulaForQtyCol As Integer, drow As DataRow)
        Dim Value As Object
        Dim Column As String

        Dim NumOfRows As Integer = CInt(drow("NumOfRows"))
        Dim QDVType As Integer = CInt(drow("QDV_Type"))
        Dim DataIsWrong As Boolean = CBool(drow("DataIsWrong"))
        Dim SellingDataIsWrong As Boolean = CBool(drow("SellingDataIsWrong"))
        ' These sets list the fields whose values depend on cost or selling calculations; such
        ' fields show NA while their data is flagged wrong or a recalculation is pending.
        Dim FieldsToCheck As SortedList = estimate.GetFieldsDependingOnCalcCosts()
        Dim FieldsToCheckForSelling As SortedList = estimate.GetFieldsDependingOnCalcSellingPrices()
        Dim TakeForcedField As String
        Dim NewCutOff As Date

        For Each col As Integer In VarInfoOnPosition.Keys
            Dim ColInfo As QDAPI.ColumnDefiner = VarColsNomen(VarInfoOnPosition(col).ColumnID)
            Column = ColInfo.ColumnId
            ' For subcontractor rows (QDV_Type 2), the quantity-in-minutes and
            ' formula-for-quantity columns are locked as the loop reaches them. Other rows lock
            ' both by position whenever hidden column 1000 holds a number above 1.
            If QDVType = 2 Then
                If Column = "QuantityInMinutes" OrElse Column = "FORMULA_FOR_QUANTITY" Then
                    wsheet.Cells(ActualRow, col).Locked = True
                End If
            Else
                ' Comparing an Integer with Nothing compares it with 0, so a quantity-in-minutes
                ' column at position 0 is treated as absent and never locked here.
                If QtyInMinutesCol <> Nothing Then
                    If Cells(ActualRow, 1000).Number > 1 Then
                        wsheet.Cells(ActualRow, QtyInMinutesCol).Locked = True
                    End If
                End If

                If FormulaForQtyCol > -1 AndAlso estimate.mustHandleFormulaOnQuantity Then
                    If Cells(ActualRow, 1000).Number > 1 Then
                        wsheet.Cells(ActualRow, FormulaForQtyCol).Locked = True
                    End If
                End If


            End If

            ' Presence is checked in Formulas, or in FormulasAll for the flat modes, but the text
            ' always comes from FormulasAll, so every key of Formulas must also exist there.
            ' Placeholder {0} receives the 1-based sheet row, so row index 4 yields "5".
            If Formulas.ContainsKey(Column) OrElse ((NomenclaturesMode = QDAPI.Estimate.NomenModeIds.ArticlesFlat OrElse NomenclaturesMode = QDAPI.Estimate.NomenModeIds.AllFlat) AndAlso FormulasAll.ContainsKey(Column)) Then
                Select Case ColInfo.SumType
                    Case QDAPI.ColumnDefiner.ESumType.Max
                        Cells.SetFormula(ActualRow, col,
        String.Format(FormulasAll(Column), (ActualRow + 1).ToString))
                    ' In the flat modes a summed column is blanked. Otherwise a single row gets
                    ' its own formula, and a group sums the rows below it: NumOfRows 3 gives
                    ' =SUM(R[1]C:R[3]C), covering the next three rows.
                    Case QDAPI.ColumnDefiner.ESumType.Sum
                        If (NomenclaturesMode = QDAPI.Estimate.NomenModeIds.ArticlesFlat OrElse NomenclaturesMode = QDAPI.Estimate.NomenModeIds.AllFlat) Then
                            Cells.SetText(ActualRow, col, "")
                        Else
                            If NumOfRows = 1 Then
                                Cells.SetFormula(ActualRow, col,
                             String.Format(FormulasAll(Column), (ActualRow + 1).ToString))

                            Else
                                Dim Fml As String
                                Fml = "=SUM(R[1]C:R[" & NumOfRows.ToString & "]C)"
                                ' This is written through wbView's active worksheet rather than
                                ' Cells, so that worksheet must be the grid being filled.
                                wbView.ActiveWorksheet.Cells(ActualRow, col).FormulaR1C1 = Fml
                            End If
                        End If
                    ' A Min column only shows a value for single rows; group rows are blanked
                    ' rather than given a formula.
                    Case QDAPI.ColumnDefiner.ESumType.Min
                        If NumOfRows = 1 Then
                            Cells.SetFormula(ActualRow, col,
            String.Format(FormulasAll(Column), (ActualRow + 1).ToString))

                        Else
                            Cells.SetText(ActualRow, col, "")

                        End If
                    ' Max and every other sum type get the per-row formula even on group rows.
                    Case Else
                        Cells.SetFormula(ActualRow, col,
                String.Format(FormulasAll(Column), (ActualRow + 1).ToString))
                End Select
            ElseIf tableColumnNames.ContainsKey(Column) Then
                Value = drow(Column)

                If Microsoft.VisualBasic.IsDBNull(Value) Then
                    ' A null in an editable article differentiator column shows "~", so the row
                    ' can be told apart from an empty text value.
                    If ColInfo.AllowEntry = 1 AndAlso ColInfo.DifferentiatorForArticles Then
                        Cells.SetText(ActualRow, col, "~")
                    Else
                        Cells.SetText(ActualRow, col, "")
                    End If
                Else
                    Select Case ColInfo.FieldFormat
                        Case Ixdaza.CommonApi.FieldFormat.CheckBox
                            Cells.SetText(ActualRow, col, CStr(CBool(Value)))
                        Case Ixdaza.CommonApi.FieldFormat.datefield
                            ' Dates are stored as Julian day numbers, and values below 2415020.5
                            ' are raised to it. A resulting year of 1900 shows blank, 1901 shows
                            ' "#Error", and any other date is stored as an OLE Automation number
                            ' so the cell's date format applies.
                            NewCutOff = QDAPI.Common.DateTimeFromJulianDay(Math.Max(CDbl(Value), 2415020.5), 0)
                            If NewCutOff.Year = 1900 Then
                                Cells.SetText(ActualRow, col, "")
                            ElseIf NewCutOff.Year = 1901 Then
                                Cells.SetText(ActualRow, col, "#Error")
                            Else
                                Dim myvalue As Double = NewCutOff.ToOADate
                                Cells.SetNumber(ActualRow, col, myvalue)
                            End If
                        Case Ixdaza.CommonApi.FieldFormat.IntegerNumberField, Ixdaza.CommonApi.FieldFormat.NumberField
                            ' Group rows spanning several lines show 0 as their line number.
                            If NumOfRows > 1 And ColInfo.ColumnId = "LineNumber" Then
                                Cells.SetNumber(ActualRow, col, 0)
                            ElseIf (FieldsToCheck.ContainsKey(ColInfo.ColumnId) AndAlso (DataIsWrong = True Or estimate.MustRecalcDetailRows Or estimate.MustReFreshGantt)) Or (FieldsToCheckForSelling.ContainsKey(ColInfo.ColumnId) AndAlso (SellingDataIsWrong = True Or estimate.MustRecalcDetailRowsSelling)) Then
                                Cells.SetText(ActualRow, col, My.Resources.Resources.General_SymbolNA)
                            Else
                                TakeForcedField = estimate.GetTakeForcedField(ColInfo)
                                ' A zero value with a forced-flag field is read from that flag:
                                ' null shows "~", 1 shows the text "0", and any other flag stores
                                ' the number 0. For example, value 0 with flag 1 shows "0" as text
                                ' rather than as a number.
                                If TakeForcedField <> "" AndAlso Value = 0 Then
                                    Value = drow(TakeForcedField)
                                    If Value Is Nothing OrElse IsDBNull(Value) Then
                                        Cells.SetText(ActualRow, col, "~")
                                    ElseIf Value = 1 Then
                                        Cells.SetText(ActualRow, col, "0")
                                    Else
                                        Cells.SetNumber(ActualRow, col, 0)
                                    End If
                                Else
                                    ' A value equal to a non-zero default is hidden when
                                    ' ShowDefaultValue is 0. Magnitudes beyond 1e40 show the error
                                    ' symbol instead of a number.
                                    If ColInfo.ShowDefaultValue = 0 AndAlso ColInfo.DefaultValueNumericField <> 0 AndAlso ColInfo.DefaultValueNumericField = Value Then
                                        Cells.SetText(ActualRow, col, "")
                                    ElseIf Value > 1.0E+40 OrElse Value < -1.0E+40 Then
                                        Cells.SetText(ActualRow, col, My.Resources.Resources.General_SymbolError)
                                    Else
                                        Cells.SetNumber(ActualRow, col, CDbl(Value))
                                    End If
                                End If
                            End If
                        Case Ixdaza.CommonApi.FieldFormat.TextField, Ixdaza.CommonApi.FieldFormat.BigTextField
                            If Column = "TaskInGantt" AndAlso Value.ToString = "<Multi>" Then
                                Cells.SetText(ActualRow, col, My.Resources.Resources.Gantt_Multiple)
                            Else

                                ' Descriptions are indented by three spaces on expanded rows, and
                                ' on single-row refreshes of group rows (column 1003 equal to 2).
                                If Column = DescColumnID And (addType = clNomen.AddType.Expand Or (addType = clNomen.AddType.RefreshSingleRow AndAlso Cells.Item(ActualRow, 1003).Number = 2)) Then
                                    Cells.SetText(ActualRow, col, "   " & Value.ToString)
                                Else
                                    Select Case ColInfo.FromWhichTable
                                        Case QDAPI.FromWhichTableEnum.Articles, QDAPI.FromWhichTableEnum.CSNormTable
                                            ' For article and CS norm columns, a non-empty default
                                            ' text is hidden as five spaces when ShowDefaultValue
                                            ' is 0.
                                            If ColInfo.ShowDefaultValue = 0 AndAlso Value.ToString = ColInfo.DefaultValueTextField AndAlso ColInfo.DefaultValueTextField <> "" Then
                                                Cells.SetText(ActualRow, col, "     ")
                                            ElseIf col < 1000 AndAlso CommonUtility.IsHyperLink(Value.ToString) Then
                                                CommonUtility.SetHyperlink(wsheet.Cells(ActualRow, col), Value.ToString)
                                            Else
                                                Cells.SetText(ActualRow, col, Value.ToString)
                                            End If
                                        Case Else
                                            If col < 1000 AndAlso CommonUtility.IsHyperLink(Value.ToString) Then
                                                CommonUtility.SetHyperlink(wsheet.Cells(ActualRow, col), Value.ToString)
                                            Else
                                                Cells.SetText(ActualRow, col, Value.ToString)
                                            End If
                                    End Select
                                End If
                            End If
                    End Select
                End If

            End If
        Next
    End Sub

End Class
End Namespace
