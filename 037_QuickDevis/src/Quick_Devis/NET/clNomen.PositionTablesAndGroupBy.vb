' Works out where every nomenclature field sits in the sheet and handles the column commands of
' the IEditColumns interface: width, saved layouts and number format. FillInfoOnPositionTables
' fills the lookup tables that map field IDs to sheet columns, with -1 meaning not placed, and
' ends by calling CreateFormulas, which turns bracketed field names into column references using
' those positions. FillGroupByInfo rebuilds a temporary SQLite table that holds the row order of a
' matching overhead worksheet, and fills LevelsByRow, so that groups can follow that order and
' outline. Column edits run inside an undo transaction with the sheet unprotected, then the view
' is repainted.
Imports MelneRia
Imports SpreadsheetGear
Imports QDAPI
Imports System.Data.SqlClient
Imports SpreadsheetGear.Advanced.Cells
Imports Microsoft.Office.Interop
Imports Elegant.Ui

Namespace Quick_Devis.NET
Partial Public Class clNomen
    Implements IEditColumns

    ''' <summary>
    ''' Formulas keyed by column ID: the per-row formulas that Formulas also holds, plus group-level
    ''' formulas for coefficient columns and average-in-groups columns.
    ''' </summary>
    Private FormulasAll As Dictionary(Of String, String)


    ''' <summary>
    ''' Opens the column-width dialog for the current view and acts on its result string; an
    ''' exception is passed to MyError.
    ''' </summary>
    Friend Sub ColumnWidth()
        Try
            Using frmW As frmColumnWidth = WbkViewColumns.ColumnWidth(wbView, True)
                Select Case frmW.result
                    ' OK applies the typed width only when it parses as a number; any other text
                    ' is ignored without a message.
                    Case "OK"
                        If IsNumeric(frmW.ColumnWidth) Then
                            ColumnWidth(frmW.ColumnWidth)
                        End If
                    Case "Cancel"
                        Exit Sub
                    ' Drag switches to interactive mode: the sheet is unprotected and headings are
                    ' shown so the user can drag column borders; nothing happens if the mode is
                    ' already on.
                    Case "Drag"
                        If Not ColumnWidthMode Then
                            ColumnWidthMode = True
                            frmEstimate.UnprotectBOQ()
                            wsheet.WindowInfo.DisplayHeadings = True
                        End If
                End Select
            End Using
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Sub clNomen_ColumnWidth() Implements IEditColumns.ColumnWidth
        Call ColumnWidth()
    End Sub


    ''' <summary>
    ''' Stores the current column definitions through the estimate's API so that ColumnsLoadLayout
    ''' can restore them later.
    ''' </summary>
    Friend Sub ColumnsSaveLayout()
        Dim settings As New ColumnLayoutSettings
        settings.SaveLayout(estimate.MyAPI, VarColsNomen)
    End Sub

    Private Sub clNomen_ColumnsSaveLayout() Implements IEditColumns.ColumnsSaveLayout
        Call ColumnsSaveLayout()
    End Sub

    Friend Sub ColumnsLoadLayout()
        Dim settings As ColumnLayoutSettings = ColumnLayoutSettings.LoadLayout(estimate.MyAPI)
        ' LoadLayout may return Nothing when no layout is stored; in that case the view is left as
        ' it is.
        If Not settings Is Nothing Then
            settings.ApplyLayout(ViewForColumnDefs, estimate, VarColsNomen)
            RepaintView(True, True, False)
        End If
    End Sub

    Private Sub clNomen_ColumnsLoadLayout() Implements IEditColumns.ColumnsLoadLayout
        Call ColumnsLoadLayout()
    End Sub

    ''' <summary>
    ''' Applies one number format to every selected whole column that maps to a field; it runs only
    ''' while the class is Idle, so re-entrant calls return at once.
    ''' </summary>
    Friend Sub ColumnNumberFormat(format As String)
        If State <> ClassState.Idle Then
            Exit Sub
        End If
        Dim i As Integer

        wbView.BeginUpdate()
        Call frmEstimate.UnprotectBOQ()
        State = ClassState.Busy
        Try
            ' All column definitions change inside one undo transaction, so a single undo reverts
            ' the whole selection; any error rolls it back.
            Call clUndo.BeginTransaction("", Nothing, False)

            ' Columns selected ?
            If wsheet.WindowInfo.RangeSelection.IsEntireColumns Then
                ' The area and column loops only run when the selection is made of entire columns;
                ' a selection of cells commits an empty transaction.
                For Each area As IRange In wbView.RangeSelection.Areas
                    For i = area.Column To area.Column + area.ColumnCount - 1
                        ' A selected column with no mapped field is skipped.
                        If Not VarInfoOnPosition.ContainsKey(i) Then Continue For
                        Dim coldef As ColumnDefiner = VarColsNomen(VarInfoOnPosition(i).ColumnID)

                        ' The new format is converted to US notation with the field's own
                        ' FieldFormat as context before it is stored on the column definition.
                        coldef.NumberFormat = QDAPI.clGlobalization.FormatNumberToUS(coldef.FieldFormat, format)

                        estimate.SetColumnDefinition(ViewForColumnDefs, coldef, False, True, "", True)
                    Next
                Next
            End If
            clUndo.CommitTransaction(Nothing)
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex, True)
        Finally
            ' Finally restores Idle state, sheet protection and screen updating even after an
            ' error, so the view is never left locked or unprotected.
            State = ClassState.Idle
            frmEstimate.ProtectBOQ()
            wbView.EndUpdate()
        End Try
        ' Repainting waits until EndUpdate has run, so the new formats are drawn in one pass.
        RepaintView(True, False, True)
    End Sub

    ''' <summary>
    ''' Returns False for the two internal-article columns and for TaskInGantt when the estimate has
    ''' no Gantt feature; every other column is allowed. The function has no declared type, so it
    ''' returns Object.
    ''' </summary>
    Friend Shared Function FieldAllowedAccordingToFeatures(estimate As Estimate, coldef As ColumnDefiner)
        If coldef.ColumnId = "InternalArticleName" Then
            Return False
        End If
        If coldef.ColumnId = "ReferenceToInternalArticle" Then
            Return False
        End If
        If coldef.ColumnId = "TaskInGantt" And estimate.GanttFeature = QDAPI.Estimate.EGantt.NoGantt Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Rebuilds every position table from VarColsNomen. Each list first gets its field IDs with -1,
    ''' then the loop over column definitions replaces -1 with a real sheet column or with a hidden
    ''' column numbered from 1010 upward.
    ''' </summary>
    Private Sub FillInfoOnPositionTables()
        Dim ColNo As Integer
        Dim principalColumns As Dictionary(Of String, ColumnDefiner) = VarColsNomen

        Try
            VarInfoOnPosition.Clear()

            Me.GroupByList = New Dictionary(Of String, Integer)
            Me.SumList = New Dictionary(Of String, String)

            ' Quantity and QuantityInOptions are always summed, whatever their column definitions
            ' say.
            SumList.Add("Quantity", (-1))
            SumList.Add("QuantityInOptions", (-1))
            Me.NeededForCalcul = New Dictionary(Of String, Integer)
            Me.NeededForCalculAll = New Dictionary(Of String, Integer)
            ' NeededForCalcul takes the fields returned for False; NeededForCalculAll takes those
            ' plus any extra fields returned for True, without duplicates.
            Dim lst = estimate.GetFieldsForNomenCalc(False)
            For Each i In lst
                NeededForCalcul.Add(i, -1)
                NeededForCalculAll.Add(i, -1)
            Next
            lst = estimate.GetFieldsForNomenCalc(True)
            For Each i In lst
                If Not NeededForCalculAll.ContainsKey(i) Then
                    NeededForCalculAll.Add(i, -1)
                End If
            Next

            ' The view type adds its own key field: KeyInGantt for Gantt, the reference column for
            ' Nomenclature, nothing for Versions.
            Select Case ViewType
                Case Estimate.ViewType.Gantt
                    NeededForCalcul.Add("KeyInGantt", (-1))


                Case Estimate.ViewType.Nomenclature
                    NeededForCalcul.Add(ReferenceColumnID, (-1))

                Case Estimate.ViewType.Versions

            End Select


            OverviewList = New Dictionary(Of String, Integer)

            ' Every workbook name of the form VALUE_<field> in the bottom view registers that
            ' field in OverviewList, but only if the field is a known column.
            For Each name As IName In wbViewBottom.ActiveWorkbook.Names
                Dim nt As String = name.Name
                If nt.StartsWith("VALUE_") Then
                    Dim VarName = nt.Replace("VALUE_", "")
                    If VarColsNomen.ContainsKey(VarName) Then
                        OverviewList.Add(VarName, -1)
                    End If
                End If
            Next

            ' These markers are reset to -1 and refilled by the loop further down; fields left at
            ' -1 have no column.
            ColReference = -1
            ColLineColor = -1
            ColDesc = -1
            DescColumnID = ""

            TechnicalList = New Dictionary(Of String, Integer)
            For i As Integer = 0 To UBound(TechnicalFields)
                TechnicalList.Add(TechnicalFields(i), (-1))
            Next
            Select Case ViewType
                Case Estimate.ViewType.Gantt
                    TechnicalList.Add("TaskInGantt", (-1))
                    TechnicalList.Add("KeyInGantt", (-1))

                Case Estimate.ViewType.Nomenclature
                    If Not TechnicalList.ContainsKey(ReferenceColumnID) Then
                        TechnicalList.Add(ReferenceColumnID, (-1))
                    End If
                Case Estimate.ViewType.Versions

            End Select

            For Each coldef As ColumnDefiner In VarColsNomen.Values

                ' Cost and time per unit columns, and personalized MT columns that have no
                ' formula, become technical fields, but only when they are not progress fields.
                If coldef.HardColumnName = "CostPerUnitMT" Or coldef.HardColumnName = "TimePerUnit" _
                    Or coldef.HardColumnName = "TotalCostPerUnit" Or coldef.HardColumnName = "TotalTimePerUnit" Then
                    If coldef.ProgressField = "" Then
                        If Not TechnicalList.ContainsKey(coldef.ColumnId) Then
                            TechnicalList.Add(coldef.ColumnId, (-1))
                        End If
                    End If
                ElseIf (coldef.FromWhichTable = FromWhichTableEnum.MTcol Or coldef.FromWhichTable = FromWhichTableEnum.MainToSubMT) _
                   And coldef.UseWhat = UseWhatEnum.Personalized And coldef.Formula = "" Then
                    If coldef.ProgressField = "" Then
                        If Not TechnicalList.ContainsKey(coldef.ColumnId) Then
                            TechnicalList.Add(coldef.ColumnId, (-1))
                        End If
                    End If
                ElseIf coldef.ColumnId = "Description" Then
                    If coldef.PositionOfField > 0 Then
                        DescColumnID = "Description"
                        ColDesc = coldef.PositionOfField
                    End If
                ElseIf coldef.ColumnId.StartsWith("Description".ToUpper & "_") Then
                    If coldef.PositionOfField > 0 AndAlso DescColumnID <> "Description" Then
                        If ColDesc = -1 OrElse coldef.PositionOfField < ColDesc Then
                            DescColumnID = coldef.ColumnId
                            ColDesc = coldef.PositionOfField
                        End If
                    End If
                End If
            Next
            ' With no placed description column, Description is still used as the ID, so
            ' DescColumnID is never empty after this point.
            If DescColumnID = "" Then
                DescColumnID = "Description"
            End If
            If Not TechnicalList.ContainsKey(DescColumnID) Then
                TechnicalList.Add(DescColumnID, (-1))
            End If
            ' The parent column of every slave list is kept as a technical field so that dependent
            ' lists can read it.
            For Each parentListName As String In estimate.SlaveLists.Keys
                Dim parentListInfo As QDAPI.Estimate.ParentListInfo = estimate.SlaveLists.Item(parentListName)
                If Not TechnicalList.ContainsKey(parentListInfo.ParentColumnID) Then
                    TechnicalList.Add(parentListInfo.ParentColumnID, (-1))
                End If
            Next

            ' Fields that have no position on the sheet but are needed get consecutive column
            ' numbers starting at 1010: the first becomes 1010, the next 1011.
            ColNo = 1010
            Me.MaxCol = 0
            For i = 0 To VarColsNomen.Count - 1
                Dim coldef As ColumnDefiner = VarColsNomen.Values(i)

                Select Case NomenclaturesMode
                    Case Estimate.NomenModeIds.CurrentKind, Estimate.NomenModeIds.ByWorksection
                        ' AndAlso binds tighter than OrElse, so this reads as: a non-progress
                        ' differentiator column outside InfoToArt_Nom, or the current group-by,
                        ' sort-by or reference column.
                        If coldef.ProgressField = "" AndAlso
                           coldef.DifferentiatorForArticles AndAlso
                           coldef.FromWhichTable <> FromWhichTableEnum.InfoToArt_Nom _
                           OrElse
                           frmEstimate.NomenclaturesGroupBy = coldef.ColumnId OrElse
                           frmEstimate.NomenclaturesSortBy = coldef.ColumnId OrElse
                           ReferenceColumnID = coldef.ColumnId Then
                            Me.GroupByList.Add(coldef.ColumnId, (-1))
                        End If
                    ' By-article and priced modes group only by the chosen group-by column.
                    Case Estimate.NomenModeIds.ByArticle, Estimate.NomenModeIds.Priced
                        If frmEstimate.NomenclaturesGroupBy = coldef.ColumnId Then
                            Me.GroupByList.Add(coldef.ColumnId, (-1))
                        End If
                End Select

                If coldef.NeedsSum Then
                    Me.SumList.Add(coldef.ColumnId, (-1))
                End If

                ' A placed field is recorded at its own position, and each list that knows it gets
                ' that position as well.
                If coldef.PositionOfField > 0 Then
                    VarInfoOnPosition.Add(coldef.PositionOfField, New VarInfo(coldef.ColumnId))
                    ' not allowed depending on features
                    If FieldAllowedAccordingToFeatures(estimate, coldef) Then
                        FirstVisibleColumn = Math.Min(FirstVisibleColumn, coldef.PositionOfField)
                        MaxCol = Math.Max(MaxCol, coldef.PositionOfField)
                    End If

                    If OverviewList.ContainsKey(coldef.ColumnId) Then
                        OverviewList(coldef.ColumnId) = coldef.PositionOfField
                    End If
                    If NeededForCalcul.ContainsKey(coldef.ColumnId) Then
                        NeededForCalcul(coldef.ColumnId) = coldef.PositionOfField
                    End If
                    If NeededForCalculAll.ContainsKey(coldef.ColumnId) Then
                        NeededForCalculAll(coldef.ColumnId) = coldef.PositionOfField
                    End If
                    If TechnicalList.ContainsKey(coldef.ColumnId) Then
                        TechnicalList(coldef.ColumnId) = coldef.PositionOfField
                        If coldef.ColumnId = "Reference" Then
                            ColReference = coldef.PositionOfField
                        End If
                        If coldef.ColumnId = "LineColor" Then
                            ColLineColor = coldef.PositionOfField
                        End If
                    End If
                ElseIf coldef.ColumnId IsNot Nothing AndAlso
                        (OverviewList.ContainsKey(coldef.ColumnId) _
                        Or NeededForCalculAll.ContainsKey(coldef.ColumnId) _
                        Or TechnicalList.ContainsKey(coldef.ColumnId)) Then
                    VarInfoOnPosition.Add(ColNo, New VarInfo(coldef.ColumnId))
                    If OverviewList.ContainsKey(coldef.ColumnId) Then
                        OverviewList(coldef.ColumnId) = ColNo
                    End If
                    If NeededForCalcul.ContainsKey(coldef.ColumnId) Then
                        NeededForCalcul(coldef.ColumnId) = ColNo
                    End If
                    If NeededForCalculAll.ContainsKey(coldef.ColumnId) Then
                        NeededForCalculAll(coldef.ColumnId) = ColNo
                    End If
                    If TechnicalList.ContainsKey(coldef.ColumnId) Then
                        TechnicalList(coldef.ColumnId) = ColNo
                        If coldef.ColumnId = "Reference" Then
                            ColReference = ColNo
                        End If
                        If coldef.ColumnId = "LineColor" Then
                            ColLineColor = ColNo
                        End If
                    End If
                    ColNo += 1
                End If
            Next

            ' Formulas are built last because they need the final column numbers in
            ' NeededForCalculAll.
            CreateFormulas()

        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the group order and outline levels for the view. The temporary NomenClatures_Order
    ''' table is dropped on every call, so it only exists while an overhead order is in use.
    ''' </summary>
    Private Sub FillGroupByInfo()
        Dim cmd0 As SQLite.SQLiteCommand
        Dim compare As String


        UseOverheadOrder = False
        ShowOutline = False
        LevelsByRow.Clear()

        cmd0 = New SQLite.SQLiteCommand("Drop table if exists NomenClatures_Order", estimate.EstimateConnection)
        Try
        cmd0.ExecuteNonQuery()


        ' Only view type 0 goes on; for the others the table stays dropped, ShowOutline stays
        ' False, and Finally still disposes the command.
        If ViewType <> 0 Then
            Exit Sub
        End If

        Select Case NomenclaturesMode
            Case Estimate.NomenModeIds.CurrentKind, Estimate.NomenModeIds.ByWorksection, Estimate.NomenModeIds.Others
                If VarColsNomen.ContainsKey(frmEstimate.NomenclaturesGroupBy) Then
                    Dim coldef As ColumnDefiner = VarColsNomen.Item(frmEstimate.NomenclaturesGroupBy)
                    compare = ""
                    Dim part As Integer = 0
                    ' The worksheet tag to match and the description layout (part) come from the
                    ' group-by column: kind IDs use part 2, kind-and-name uses 3, name-and-kind
                    ' uses 4. A list column with ListBox 2 or more uses its own ID and its ListBox
                    ' value.
                    Select Case coldef.HardColumnName
                        Case "MaterialKindID", "PlannerKindID", "TimeKindID"
                            compare = coldef.SetOfFields
                            part = 2
                        Case "KindAndNameMT", "KindAndNameWF"
                            compare = coldef.SetOfFields
                            part = 3
                        Case "NameAndKindMT", "NameAndKindWF"
                            compare = coldef.SetOfFields
                            part = 4
                        Case Else
                            If coldef.ListBox >= 2 Then
                                compare = frmEstimate.NomenclaturesGroupBy
                                part = coldef.ListBox
                            End If
                    End Select
                    For Each ws As IWorksheet In estimate.GetOverheadWorkbook.Worksheets
                        If compare <> "" Then
                            ' The overhead worksheet is chosen by its tag in IV4 matching the
                            ' compare value; worksheets marked TEMPLATE in IV3 are skipped.
                            If ws.Cells("IV4").Text = compare AndAlso ws.Cells("IV3").Text <> "TEMPLATE" Then
                                cmd0.CommandText = "Create temp table NomenClatures_Order (KindID Nchar(15) DEFAULT '' NOT NULL, " &
                                    " Ovh_Position	Integer DEFAULT 0 NOT NULL" &
                                    ")"
                                cmd0.ExecuteNonQuery()
                                ' Both columns have unique indexes; together with Insert Or
                                ' Ignore, a repeated description keeps its first, lowest row, and
                                ' later rows with the same text are not inserted.
                                cmd0.CommandText = "CREATE UNIQUE INDEX NomenClatures_Order_Index1 ON NomenClatures_Order (KindID)"
                                cmd0.ExecuteNonQuery()
                                cmd0.CommandText = "CREATE UNIQUE INDEX NomenClatures_Order_Index2 ON NomenClatures_Order (Ovh_Position)"
                                cmd0.ExecuteNonQuery()

                                cmd0.CommandText = "Insert Or Ignore Into NomenClatures_Order (KindID, Ovh_Position) Values(@KindID, @Ovh_Position)"
                                cmd0.Parameters.Add("@KindID", DbType.String)
                                cmd0.Parameters.Add("@Ovh_Position", DbType.Int32)

                                UseOverheadOrder = True

                                Dim NbRows As Integer = estimate.GetNbOfRows(ws)

                                ' Rows run from 11 through 11+NbRows inclusive, so NbRows 3 covers
                                ' rows 11 to 14. Row 11 always gets an empty description, so blank
                                ' keys sort first.
                                For row As Integer = 11 To 11 + NbRows

                                    Dim grp As New GroupByInfo

                                    grp.Level = ws.Cells(row, 0).EntireRow.OutlineLevel
                                    If row = 11 Then
                                        grp.Description = ""
                                    Else
                                        Select Case part
                                            Case 2
                                                grp.Description = ws.Cells(row, 0).Text
                                            Case 3
                                                ' Part 3 joins code and trimmed name: "A01" and "
                                                ' Concrete " give "A01  [Concrete]". Part 4 swaps
                                                ' them, and part 5 pads with spaces before the
                                                ' bracketed code.
                                                grp.Description = ws.Cells(row, 0).Text & "  [" & ws.Cells(row, 1).Text.Trim & "]"
                                            Case 4
                                                grp.Description = ws.Cells(row, 1).Text.Trim & "  [" & ws.Cells(row, 0).Text & "]"
                                            Case 5
                                                grp.Description = ws.Cells(row, 1).Text.Trim & " ".PadRight(100) & "[" & ws.Cells(row, 0).Text & "]"
                                        End Select
                                    End If
                                    grp.AlreadyShown = False
                                    ' LevelsByRow is keyed by overhead row, so each entry keeps
                                    ' the outline level of its row and starts with AlreadyShown
                                    ' False.
                                    LevelsByRow.Add(row, grp)
                                    cmd0.Parameters("@KindID").Value = grp.Description
                                    cmd0.Parameters("@Ovh_Position").Value = row
                                    cmd0.ExecuteNonQuery()
                                Next
                            End If
                        End If
                    Next
                End If
                ' The outline is turned on for these modes even when no overhead worksheet
                ' matched; summary rows go above their details.
                ShowOutline = True
                wsheet.WindowInfo.DisplayOutline = True
                wsheet.Outline.SummaryRow = SpreadsheetGear.SummaryRow.Above

            Case Else
                ShowOutline = False
                wsheet.WindowInfo.DisplayOutline = False
                wsheet.Outline.SummaryRow = SpreadsheetGear.SummaryRow.Above


        End Select
        Finally
            cmd0.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Builds cell formulas from column definitions by replacing each [FieldID] with that field's
    ''' column letters followed by a {0} placeholder. For example, [Qty]*[Price] becomes the letters
    ''' of Qty's column plus {0}, times the letters of Price's column plus {0}.
    ''' </summary>
    Private Sub CreateFormulas()
        Formulas = New Dictionary(Of String, String)
        FormulasAll = New Dictionary(Of String, String)

        For Each ColId As String In NeededForCalculAll.Keys
            ' Every key of NeededForCalculAll must exist in VarColsNomen; Item throws if one does
            ' not.
            Dim coldef = VarColsNomen.Item(ColId)
            Dim formula As String
            Dim ColNo As Integer
            formula = coldef.Formula
            ' Only row formulas flagged ForNomsInsteadOfMins go into Formulas; both tables receive
            ' them.
            If coldef.ForNomsInsteadOfMins = 1 And formula <> "" Then
                For Each VarInform As String In NeededForCalculAll.Keys
                    ColNo = NeededForCalculAll(VarInform)
                    ' Replacement uses plain text, so a field ID that is also the start of a
                    ' longer bracketed ID is not confused with it, because the closing bracket is
                    ' part of the search text.
                    formula = formula.Replace("[" & VarInform & "]", Common.GetColumnAsLetters(ColNo) & "{0}")
                Next
                ' The formula is converted to the current culture after the references are
                ' replaced, so separators match what the spreadsheet expects.
                formula = Common.FormatFormulaToCurrentCulture(formula)
                Formulas.Add(ColId, formula)
                FormulasAll.Add(ColId, formula)
            Else
                Select Case coldef.HardColumnName
                    Case "CoefficientMT", "CoefficientMTPct", "CoefficientWF", "CoefficientWFPct"
                        ' Coefficient columns use their group formula only when one is set, and it
                        ' goes into FormulasAll alone.
                        formula = coldef.FormulaOnGroups
                        If formula = "" Then
                            ' on garde les formules par défaut dans le tableau de recopie
                        Else

                            For Each VarInform As String In NeededForCalculAll.Keys
                                ColNo = NeededForCalculAll(VarInform)
                                formula = formula.Replace("[" & VarInform & "]", Common.GetColumnAsLetters(ColNo) & "{0}")
                            Next
                            formula = Common.FormatFormulaToCurrentCulture(formula)
                            FormulasAll.Add(ColId, formula)
                        End If
                    Case Else
                        ' Columns averaged in groups reuse their row formula as a group formula in
                        ' FormulasAll.
                        If coldef.SumType = ColumnDefiner.ESumType.AverageInGroups Then
                            formula = coldef.Formula
                            For Each VarInform As String In NeededForCalculAll.Keys
                                ColNo = NeededForCalculAll(VarInform)
                                formula = formula.Replace("[" & VarInform & "]", Common.GetColumnAsLetters(ColNo) & "{0}")
                            Next
                            formula = Common.FormatFormulaToCurrentCulture(formula)
                            FormulasAll.Add(ColId, formula)
                        End If

                End Select
            End If

        Next

    End Sub


End Class
End Namespace
