' Builds the rows of a nomenclature sheet by creating SQLite views over minutes and baseline data,
' composing one SQL query for the rows and one for formulas, and passing both result tables to
' AddRowsFromDataTables. The view names depend on the view type. Estimate sets the source views up
' through estimate.CreateMinutesView and CreateNomenViewFromNomenView2. GROUP BY and ORDER BY text
' comes from GroupByList and the frmEstimate grouping and sorting settings. A normal add stores
' the row query in a temp table and reads it back in order. Expand and refresh calls instead join
' NomenclaturesTemp, which is built from a reference row. Once rows are written, the method adds
' total rows and updates LastRow and Invalidated.
Imports System.Data
Imports System.Data.SQLite
Imports Quick_Devis.NET.SQLStatements
Imports Quick_Devis.NET.QDVTypes
Imports Quick_Devis.NET.Classes
Imports My.Resources.Language
Imports My.Resources.Templates


Namespace Quick_Devis.NET
Partial Public Class clNomen
    Implements MelneRia.IEditColumns



#Region "     Properties"




    ''' <summary>
    ''' View and table names for the current call. They are reset to their base names on each call,
    ''' then prefixed with "G" for Gantt or "W" for WBS, so a Gantt call uses "GNomenView",
    ''' "GNomenView2" and "GNomenclatures2".
    ''' </summary>
    Dim NomenView As String
    Dim NomenView2 As String
    Dim Nomenclatures2 As String

#End Region

#Region "    ReadMinutes"

    ''' <summary>
    ''' Returns the number of sheet rows the call wrote, measured from Startrow, or -1 when an
    ''' Expand finds a row count different from ExpectedRows. For example, with Startrow 10,
    ''' AddRowsFromDataTables returning 25 and a normal Estimate add, the grand total row raises
    ''' that to 26, LastRow becomes 25, and the result is 16.
    ''' </summary>
    Private Function AddRowsFromMinutes(taskindex As String, Startrow As Integer, addKind As AddType, SelectMatchingRow As Boolean, Optional ExpectedRows As Integer = 0) As Integer

        Dim SQLCommand As String = ""
        Dim SQLCommandForFormulas = ""
        Dim EmbedStartAt As Integer
        ' EmbedStartAt is set only when the EmbeddedExcel entry is zero or more, otherwise it
        ' keeps its default of 0.
        If TechnicalList("EmbeddedExcel") > -1 Then
            EmbedStartAt = TechnicalList("EmbeddedExcel")
        End If

        ' Only a normal add reloads the parent task list and stamps LastMajorChange, so expand and
        ' refresh calls do not count as a major change.
        If addKind = AddType.Normal Then
            ParenttaskList = estimate.GetParenttaskList()
        End If

        NomenView = "NomenView"
        NomenView2 = "NomenView2"
        Nomenclatures2 = "Nomenclatures2"

        Select Case ViewType
            Case QDAPI.Estimate.ViewType.Gantt
                NomenView = "G" & NomenView
                NomenView2 = "G" & NomenView2
                Nomenclatures2 = "G" & Nomenclatures2
            Case QDAPI.Estimate.ViewType.WBS
                NomenView = "W" & NomenView
                NomenView2 = "W" & NomenView2
                Nomenclatures2 = "W" & Nomenclatures2
            ' The Estimate view keeps the unprefixed names.
            Case QDAPI.Estimate.ViewType.Estimate
        End Select

        If addKind = AddType.Normal Then
            LastMajorChange = Date.Now
        End If
        estimate.Initialize(False)

        '*****************************************************************************************
        ' By default, query row data from Minutes
        ' Get Nomenclatures from estimate table
        '*****************************************************************************************

        Dim ColList As New Dictionary(Of String, Integer)

        ' GetRelevantCols fills ColList for the view creation calls and returns the select list.
        ' Any {0} and {1} placeholders in that list are then replaced with "*QTYPart1" and
        ' "*QTYPart1o".
        Dim SelectColumns As String = GetRelevantCols(addKind, ColList)

        SelectColumns = String.Format(SelectColumns, "*QTYPart1", "*QTYPart1o")
        SelectColumns &= ", BaseLineNumber"

        '*****************************************************************************************
        ' Get Nomenclatures from estimate table
        '*****************************************************************************************
        Dim ProcessOnlyMinutes As Boolean = True
        ' Default sources: minutes are always read, and the baseline is read only when the
        ' estimate has its own database. The row-based modes below override both flags.
        Dim ProcessOnlyBaseLine As Boolean = estimate.DatabaseOfEstimate
        Dim tmpstartrow As Integer = Startrow
        ' Expand reads from the row just above the insertion point. Startrow 12 gives reference
        ' row 11.
        If addKind = AddType.Expand Then
            tmpstartrow = Startrow - 1
        End If

        ' Expand and both refresh kinds build NomenclaturesTemp from the reference row, and Expand
        ' and group refresh also build a second temp table. Column 1005 of that row then selects
        ' exactly one source: the value 2 selects the baseline only, and any other value selects
        ' the minutes only.
        If addKind = AddType.Expand Or addKind = AddType.RefreshSingleRow Or addKind = AddType.RefreshGroupRow Then

            CreateNomenclaturesTemp(tmpstartrow)
            If addKind = AddType.Expand Or addKind = AddType.RefreshGroupRow Then
                CreateNomenclaturesTemp1(tmpstartrow)
            End If
            If Cells(tmpstartrow, 1005).Number = 2 Then
                ProcessOnlyBaseLine = True
                ProcessOnlyMinutes = False
            Else
                ProcessOnlyBaseLine = False
                ProcessOnlyMinutes = True
            End If
        End If


        Dim WhereClauseMinutes As String = ""
        Dim WhereClauseNomenclatureBaseTable As String = ""
        Dim JoinClauseMinutes As String = ""
        Dim JoinClauseNomenclatureBaseTable As String = ""
        ' Fills the WHERE and JOIN fragments for the minutes view and the baseline view, filtered
        ' by taskindex, by the add kind and by the reference row.
        GetWhereClausesForNomenView2(taskindex, addKind, tmpstartrow, WhereClauseMinutes, WhereClauseNomenclatureBaseTable,
                                           JoinClauseMinutes, JoinClauseNomenclatureBaseTable)

        ' The base table is created before its view is requested just below.
        If ProcessOnlyBaseLine Then
            estimate.CreateBaseTable()
        End If


        Dim ReferenceColumnName As String = ""

        ' Only WBS passes a reference column to the view builder. Gantt and Estimate pass an empty
        ' string.
        If ViewType = QDAPI.Estimate.ViewType.WBS Then
            ReferenceColumnName = ReferenceColumnID
        End If
        Dim mintab As List(Of QDAPI.Estimate.ViewInfo) = Nothing
        Dim bstab As List(Of QDAPI.Estimate.ViewInfo) = Nothing
        If ProcessOnlyMinutes Then
            ' The minutes view is named after NomenView2, and the baseline view below uses the
            ' same name with a "B" suffix. Both use the Nomenclatures usage with the WHERE and
            ' JOIN fragments built above.
            mintab = estimate.CreateMinutesView(ViewType, ColList, NomenView2, QDAPI.Estimate.KindAndNames.Ids, 60, True, Nothing,
                                                       Nothing, QDAPI.Estimate.ViewUsage.Nomenclatures, False, WhereClauseMinutes, JoinClauseMinutes, False, False,
                                                       ReferenceColumnName, False)
        End If

        If ProcessOnlyBaseLine Then
            bstab = estimate.CreateMinutesView(ViewType, ColList, NomenView2 & "B", QDAPI.Estimate.KindAndNames.Ids, 60, True, Nothing,
                                                      Nothing, QDAPI.Estimate.ViewUsage.Nomenclatures, True, WhereClauseNomenclatureBaseTable, JoinClauseNomenclatureBaseTable, False, False,
                                                      ReferenceColumnName, False)
        End If

        '********************************************************************************************
        'RETREIVE ROW DATA
        '********************************************************************************************

        Dim cmd As SQLiteCommand = estimate.EstimateConnection.CreateCommand
        ' The FROM clauses below read NomenView and NomenView with a "B" suffix. This call builds
        ' them from the minutes and baseline view lists, and a list is Nothing when its source is
        ' skipped.
        CreateNomenViewFromNomenView2(addKind, cmd, ProcessOnlyMinutes, ProcessOnlyBaseLine, mintab, bstab)
        ' In Both and Dynamic modes, an "All" view is dropped and recreated on every call. It is a
        ' UNION ALL of the minutes and baseline views when the estimate has a database, and a
        ' plain wrapper of the minutes view otherwise, so a single SELECT can cover every source.
        If NomenclaturesMode = QDAPI.Estimate.NomenModeIds.Both OrElse NomenclaturesMode = QDAPI.Estimate.NomenModeIds.Dynamic Then
            cmd.CommandText = "DROP VIEW IF EXISTS " & NomenView & "All"
            cmd.ExecuteNonQuery()
            If estimate.DatabaseOfEstimate Then
                cmd.CommandText = "CREATE TEMP VIEW " & NomenView & "All as Select * From " & NomenView & " UNION ALL Select * From " & NomenView & "B"
            Else
                cmd.CommandText = "CREATE TEMP VIEW " & NomenView & "All as Select * From " & NomenView
            End If
            cmd.ExecuteNonQuery()
        End If

        '*****************************************************************************************
        ' Gets Formulas from estimate table
        '*****************************************************************************************

        Dim FormulasColList As New Dictionary(Of String, Integer)
        ' The formula query uses its own column list, built through the same placeholder
        ' replacement and BaseLineNumber suffix as the row query.
        Dim FormulasSelectColumns As String = GetRelevantCols(AddType.Formulas, FormulasColList)

        FormulasSelectColumns = String.Format(FormulasSelectColumns, "*QTYPart1", "*QTYPart1o")
        FormulasSelectColumns &= ", BaseLineNumber"


        '*****************************************************************************************
        'Gets group by statement if needed
        '*****************************************************************************************

        Dim GroupBy As String = ""
        Dim GroupByFormula As String = ""
        Dim ConcatFields As String = ""

        If addKind = AddType.Normal Then

            ' Grouping applies only to normal adds. Manufacturer, Family, Supplier and
            ' UserDefinedField are grouped through UPPER so case differences merge. For keys
            ' Family and Unit, GroupBy becomes "UPPER (m.Family),m.Unit" and ConcatFields becomes
            ' "Family,Unit" once the trailing commas are trimmed.
            For Each item In GroupByList.Keys

                If item = "Manufacturer" OrElse item = "Family" OrElse item = "Supplier" OrElse item = "UserDefinedField" Then
                    GroupBy &= "UPPER (m." & item & "),"
                Else
                    GroupBy &= "m." & item & ","
                End If
                ConcatFields &= item & ","
            Next item
            GroupBy = GroupBy.TrimEnd(New Char() {","c})
            ConcatFields = ConcatFields.TrimEnd(New Char() {","c})
            ' The baseline half of the union reuses the same grouping expression.
            GroupByFormula = GroupBy
        End If


        '*****************************************************************************************
        'End of   group by statement 
        '*****************************************************************************************

        '*****************************************************************************************
        ' Gets ORDER BY from estimate table
        '*****************************************************************************************

        Dim res As String = ""
        Dim OrderBy As String = ""

        Select Case ViewType
            Case QDAPI.Estimate.ViewType.Estimate
                ' In the Estimate view, the grouping setting becomes the first sort key. Text
                ' fields sort on an UPPER_ alias, which is added to both select lists so the ORDER
                ' BY can name it after a UNION or from the temp table. Overhead ordering replaces
                ' the key with Ovh_Position, but only for fields that are not text.
                res = frmEstimate.NomenclaturesGroupBy
                If res = "Manufacturer" OrElse res = "Family" OrElse res = "Supplier" OrElse res = "UserDefinedField" Then
                    SelectColumns = SelectColumns & ", UPPER(" & res & ") as UPPER_" & res
                    If FormulasSelectColumns <> "" Then
                        FormulasSelectColumns = FormulasSelectColumns & ", UPPER(" & res & ") as UPPER_" & res
                    End If
                    OrderBy = "UPPER_" & res
                Else
                    OrderBy = res
                    If UseOverheadOrder = True Then
                        OrderBy = "Ovh_Position"
                    End If

                End If

                ' The sort setting is appended after the grouping key, and Numeric or Number
                ' columns sort descending. Grouping on Family and sorting on a numeric column X
                ' gives "UPPER_Family, X Desc".
                Dim resVar As Object = frmEstimate.NomenclaturesSortBy
                If resVar <> "" Then
                    Select Case resVar
                        Case "Manufacturer", "Family", "Supplier", "UserDefinedField"
                            SelectColumns = SelectColumns & ", UPPER(" & resVar & ") as UPPER_" & resVar
                            If FormulasSelectColumns <> "" Then
                                FormulasSelectColumns = FormulasSelectColumns & ", UPPER(" & resVar & ") as UPPER_" & resVar
                            End If
                            resVar = "UPPER_" & resVar

                    End Select
                    Dim ASCorDESC As String = ""
                    If VarColsNomen.ContainsKey(resVar) Then
                        If VarColsNomen(resVar).FieldFormat = Ixdaza.CommonApi.FieldFormat.Numeric OrElse VarColsNomen(resVar).FieldFormat = Ixdaza.CommonApi.FieldFormat.Number Then
                            ASCorDESC = " Desc"
                        End If
                    End If

                    If OrderBy = "" Then
                        OrderBy = resVar & ASCorDESC
                    Else
                        OrderBy = OrderBy & ", " & resVar & ASCorDESC
                    End If
                End If
            ' Gantt sorts first on task and key, and WBS sorts first on the reference column. The
            ' grouping and sorting settings follow as given, with no UPPER alias and no descending
            ' order.
            Case QDAPI.Estimate.ViewType.Gantt
                res = "TaskInGantt, KeyInGantt"

                OrderBy = res
                If frmEstimate.NomenclaturesGroupBy <> "" Then OrderBy = OrderBy & ", " & frmEstimate.NomenclaturesGroupBy
                If frmEstimate.NomenclaturesSortBy <> "" Then OrderBy = OrderBy & ", " & frmEstimate.NomenclaturesSortBy
            Case QDAPI.Estimate.ViewType.WBS
                res = ReferenceColumnID

                OrderBy = res
                If frmEstimate.NomenclaturesGroupBy <> "" Then OrderBy = OrderBy & ", " & frmEstimate.NomenclaturesGroupBy
                If frmEstimate.NomenclaturesSortBy <> "" Then OrderBy = OrderBy & ", " & frmEstimate.NomenclaturesSortBy
        End Select

        '*****************************************************************************************
        ' End Gets ORDER BY from estimate table 
        '*****************************************************************************************

        Dim FromClause As String = " FROM " & NomenView & " m "
        Dim FromClauseEstFormulaView = ""

        ' The baseline FROM clause reads the "B" view with the same alias m, so both halves of a
        ' union share the same column expressions.
        Dim FromClauseBase As String = " FROM " & NomenView & "B m "
        Dim FromClauseNomenclatureTempExcelFormula = ""
        ' With overhead ordering, both sources are inner-joined to Nomenclatures_Order on the
        ' grouping column. Rows whose value has no matching KindID drop out of the result.
        If UseOverheadOrder Then
            FromClause = " FROM " & NomenView & " m INNER JOIN Nomenclatures_Order o On m." & frmEstimate.NomenclaturesGroupBy & " = o.KindID "
            FromClauseBase = " FROM " & NomenView & "B m INNER JOIN Nomenclatures_Order o On m." & frmEstimate.NomenclaturesGroupBy & " = o.KindID "
        End If

        ' Refresh and Expand on the minutes side join NomenclaturesTemp to the view on
        ' BOQHexIndex, taskindex and linenumber. Gantt also matches KeyInGantt, and WBS also
        ' matches the reference column against KeyInGanttOrWBS.
        Select Case ViewType
            Case QDAPI.Estimate.ViewType.Estimate
                FromClauseEstFormulaView = " FROM NomenclaturesTemp n INNER Join " & NomenView & " m " &
                    "ON m.BOQHexIndex = n.BOQHexIndex AND m.taskindex = n.taskindex and m.linenumber = n.linenumber "
            Case QDAPI.Estimate.ViewType.Gantt
                FromClauseEstFormulaView = " FROM NomenclaturesTemp n INNER Join " & NomenView & " m " &
            "ON m.BOQHexIndex = n.BOQHexIndex AND m.taskindex = n.taskindex and m.linenumber = n.linenumber and m.KeyInGantt = n.KeyInGanttOrWBS "
            Case QDAPI.Estimate.ViewType.WBS
                FromClauseEstFormulaView = " FROM NomenclaturesTemp n INNER Join " & NomenView & " m " &
            "ON m.BOQHexIndex = n.BOQHexIndex AND m.taskindex = n.taskindex and m.linenumber = n.linenumber and m." & ReferenceColumnID & " = n.KeyInGanttOrWBS "
        End Select
        ' The baseline variant adds a match of RowIDInBase against IDInMinutes to the same keys.
        Select Case ViewType
            Case QDAPI.Estimate.ViewType.Estimate
                FromClauseNomenclatureTempExcelFormula = " FROM NomenclaturesTemp n INNER Join " & NomenView & "B m " &
                    "ON n.RowIDInBase = m.IDInMinutes AND m.BOQHexIndex = n.BOQHexIndex AND m.taskindex = n.taskindex and m.linenumber = n.linenumber "
            Case QDAPI.Estimate.ViewType.Gantt
                FromClauseNomenclatureTempExcelFormula = " FROM NomenclaturesTemp n INNER Join " & NomenView & "B m " &
        "ON n.RowIDInBase = m.IDInMinutes AND m.BOQHexIndex = n.BOQHexIndex AND m.taskindex = n.taskindex and m.linenumber = n.linenumber and m.KeyInGantt = n.KeyInGanttOrWBS "
            Case QDAPI.Estimate.ViewType.WBS
                FromClauseNomenclatureTempExcelFormula = " FROM NomenclaturesTemp n INNER Join " & NomenView & "B m " &
        "ON n.RowIDInBase = m.IDInMinutes AND m.BOQHexIndex = n.BOQHexIndex AND m.taskindex = n.taskindex and m.linenumber = n.linenumber and m." & ReferenceColumnID & " = n.KeyInGanttOrWBS "
        End Select

        '*****************************************************************************************
        ' dropping  useless columns or replacing them     
        '*****************************************************************************************
        If NomenclaturesMode = QDAPI.Estimate.NomenModeIds.Both OrElse NomenclaturesMode = QDAPI.Estimate.NomenModeIds.Dynamic Then
            ' In Both and Dynamic modes, FromClause switches to the "All" view. The normal branch
            ' then takes the single-SELECT path, and FromClauseBase goes unused.
            If UseOverheadOrder Then
                FromClause = " FROM " & NomenView & "All m INNER JOIN Nomenclatures_Order o On m." & frmEstimate.NomenclaturesGroupBy & " = o.KindID "
            Else
                FromClause = " FROM " & NomenView & "All m "
            End If
        End If


        '*****************************************************************************************
        ' ready to retreive the result 
        '*****************************************************************************************
        Dim OrderByClause As String = ""

        ' Grouping fields are appended after the sort keys so grouped rows stay ordered. OrderBy
        ' "UPPER_Family" with ConcatFields "Family" gives " ORDER BY UPPER_Family, Family".
        If GroupBy <> "" Then
            If OrderBy <> "" Then
                OrderByClause = " ORDER BY " & OrderBy & ", " & ConcatFields
            Else
                OrderByClause = " ORDER BY " & ConcatFields
            End If
        ElseIf OrderBy <> "" Then
            OrderByClause = " ORDER BY " & OrderBy
        Else
            OrderByClause = ""
        End If


        Select Case addKind
            Case AddType.Normal
                ' A union is built only when the estimate has a database and the mode is neither
                ' Both nor Dynamic. Minutes rows are tagged QDV_Type 1 and baseline rows QDV_Type
                ' 2. The trailing ORDER BY sorts the whole union in SQLite.
                If estimate.DatabaseOfEstimate AndAlso (NomenclaturesMode <> QDAPI.Estimate.NomenModeIds.Both AndAlso
                                                        NomenclaturesMode <> QDAPI.Estimate.NomenModeIds.Dynamic) Then
                    If GroupBy <> "" Then
                        SQLCommand = "SELECT " & SelectColumns & ", 1 as QDV_Type " &
                             FromClause &
                             " GROUP BY " & GroupBy &
                            " UNION ALL SELECT " & SelectColumns & ", 2 as QDV_Type " &
                             FromClauseBase &
                             " GROUP BY " & GroupByFormula & OrderByClause

                    Else
                        SQLCommand = "SELECT " & SelectColumns & ", 1 as QDV_Type " &
                              FromClause &
                             " UNION ALL SELECT " & SelectColumns & ", 2 as QDV_Type " &
                              FromClauseBase & OrderByClause
                    End If
                Else

                    If GroupBy <> "" Then
                        SQLCommand = "SELECT " & SelectColumns & ", 1 as QDV_Type " & FromClause &
                                        " GROUP BY " & GroupBy & OrderByClause
                    Else
                        SQLCommand = "SELECT " & SelectColumns & ", 1 as QDV_Type " & FromClause & OrderByClause
                    End If
                End If
            Case AddType.RefreshSingleRow, AddType.RefreshGroupRow
                ' A refresh selects only the rows joined to NomenclaturesTemp, with no grouping or
                ' ordering. Column 1005 of the reference row picks the source and the QDV_Type
                ' tag, as above.
                If Cells(tmpstartrow, 1005).Number = 2 Then
                    SQLCommand = "SELECT " & SelectColumns & ", 2 as QDV_Type " & FromClauseNomenclatureTempExcelFormula
                Else
                    SQLCommand = "SELECT " & SelectColumns & ", 1 as QDV_Type " & FromClauseEstFormulaView

                End If

            Case AddType.Expand
                ' Expanded sub-rows follow screen position, then line number within
                ' NomenclaturesTemp.
                If Cells(tmpstartrow, 1005).Number = 2 Then
                    SQLCommand = "SELECT " & SelectColumns & ", 2 as QDV_Type " & FromClauseNomenclatureTempExcelFormula &
                    " order by PosOnScreen,n.LineNumber"
                Else
                    SQLCommand = "SELECT " & SelectColumns & ", 1 as QDV_Type " & FromClauseEstFormulaView &
                    " order by PosOnScreen,n.LineNumber"
                End If
        End Select

        ' A normal add stores the composed query in a temp table, dropping any previous one first,
        ' so rows are read from a fixed snapshot. Other add kinds run the query directly.
        If addKind = AddType.Normal Then 'fill taskreferences table only if we are ready to add to nomenclature sheet
            taskreferences.Clear()
            cmd = New SQLiteCommand("DROP TABLE IF EXISTS " & Nomenclatures2, estimate.EstimateConnection)
            cmd.ExecuteNonQuery()
            cmd.CommandText = "CREATE TEMP TABLE " & Nomenclatures2 & " AS " & SQLCommand
            cmd.ExecuteNonQuery()
        End If
        ' The command is released here, and the remaining queries run through data adapters.
        cmd.Dispose()

        'Now we define the SQLCommand for the rows and for formulas

        If addKind = AddType.Normal Then
            If OrderBy <> "" Then
                ' Rows are read back from the snapshot in the sort order, with RowID as the final
                ' key so rows that tie keep their insertion order.
                SQLCommand = "SELECT * FROM " & Nomenclatures2 & " m ORDER BY " & OrderBy & ", RowID"
            Else
                SQLCommand = "SELECT * FROM " & Nomenclatures2 & " m ORDER BY RowID"
            End If

            ' Formula order is the sort keys, then the grouping fields, then QDV_Type, PosOnScreen
            ' and LineNr. With no sorting or grouping, it is just "QDV_Type, PosOnScreen, LineNr".
            Dim OrderByFormula As String = OrderBy

            If ConcatFields <> "" Then
                If OrderByFormula <> "" Then
                    OrderByFormula = OrderByFormula & ", " & ConcatFields
                Else
                    OrderByFormula = ConcatFields
                End If
            End If
            If OrderByFormula <> "" Then
                OrderByFormula = OrderByFormula & ", QDV_Type, PosOnScreen, LineNr"
            Else
                OrderByFormula = "QDV_Type, PosOnScreen, LineNr"
            End If

            ' This mirrors the row query's choice between a union and a single SELECT. The formula
            ' query never uses GROUP BY, so formula rows stay one per line.
            If estimate.DatabaseOfEstimate AndAlso (NomenclaturesMode <> QDAPI.Estimate.NomenModeIds.Both AndAlso
                                                    NomenclaturesMode <> QDAPI.Estimate.NomenModeIds.Dynamic) Then
                'We cannot use GroupBy on formula views, except of Views having only one minutes table
                SQLCommandForFormulas =
             "SELECT " & FormulasSelectColumns & ", 1 as QDV_Type " & FromClause &
            " UNION ALL SELECT " & FormulasSelectColumns & ", 2 as QDV_Type " & FromClauseBase &
            " ORDER BY " & OrderByFormula
            Else
                SQLCommandForFormulas =
            "SELECT " & FormulasSelectColumns & ", 1 as QDV_Type " & FromClause &
            " ORDER BY " & OrderByFormula
            End If
        End If

        ' rst holds the sheet rows. rst1 stays empty unless this is a normal add with a non-empty
        ' formula column list.
        Dim rst As New DataTable()
        Dim da As New SQLiteDataAdapter(SQLCommand, estimate.EstimateConnection)
        da.Fill(rst)
        Dim NomenRowCount As Integer = rst.Rows.Count
        Dim rst1 As New DataTable()
        If FormulasSelectColumns <> "" And addKind = AddType.Normal Then
            'we build a command only if not empty
            da = New SQLiteDataAdapter(SQLCommandForFormulas, estimate.EstimateConnection)
            da.Fill(rst1)
            Dim NomenFormulasRowCount As Integer = rst1.Rows.Count
        End If

        da.Dispose()
        ' The ExpectedRows check runs before AddRowsFromDataTables, so a mismatched Expand writes
        ' nothing to the sheet.
        If addKind = AddType.Expand And rst.Rows.Count <> ExpectedRows Then
            Return -1 'Expanding Minutes cell has no subitem
        Else
            Dim TempNomenclaturesCommand As String = ""
            ' The result is treated as the row after the last one written, so an unchanged
            ' Startrow means nothing was added.
            Dim res2 = AddRowsFromDataTables(Startrow, addKind, SelectMatchingRow, res, rst, rst1, TempNomenclaturesCommand)
            If res2 <> Startrow Then
                If addKind = AddType.Normal Then
                    Select Case NomenclaturesMode
                        Case QDAPI.Estimate.NomenModeIds.Both, QDAPI.Estimate.NomenModeIds.Dynamic
                            ' In Both and Dynamic modes, the query text returned through
                            ' TempNomenclaturesCommand is written to the description column of the
                            ' last added row, when that column exists.
                            If ColDesc > -1 Then
                                Cells.SetText(res2 - 1, ColDesc, TempNomenclaturesCommand)
                            End If
                    End Select
                    ' In every mode except Both, the row after the data gets 1 in column 1009 and
                    ' is filled as the total row.
                    If NomenclaturesMode <> QDAPI.Estimate.NomenModeIds.Both Then
                        Cells.SetNumber(res2, 1009, 1)
                        FillTotalRow(TempNomenclaturesCommand, res2)
                    End If

                End If
            End If
            ' Only the Estimate view gets a grand total row. Incrementing res2 keeps that row
            ' inside LastRow and the returned count.
            If addKind = AddType.Normal AndAlso ViewType = QDAPI.Estimate.ViewType.Estimate Then
                FillGrandTotalRow(res2)
                res2 += 1
            End If
            If addKind = AddType.Normal Then
                LastRow = res2 - 1
                Invalidated = False
            End If
            ' For expand and refresh calls, this is the raw count from AddRowsFromDataTables, with
            ' no total rows added.
            Return res2 - Startrow
        End If

    End Function

#End Region

End Class
End Namespace
