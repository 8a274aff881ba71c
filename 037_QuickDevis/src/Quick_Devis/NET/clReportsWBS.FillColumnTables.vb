' Works out, for a WBS-style report, which column of the expanded layout sheet plays which role,
' and which columns the user may not see. FillColumnTables first scans the WBS workbook's first
' sheet to build AllowedFieldsInWBS. A second scan over ExpandedWorksheet then fills
' NotAllowedCols, CondensedRefs, ExpandedRefs, the per-progress-statement column and language
' maps, and MaxCol, and that scan depends on the finished allowed list. Selling unit/total pairs
' are built last, before CreatePosOnScreenRefs runs and, for WBS, call-off and Minutes reports,
' the sum, formula and formatting column lists are gathered. InsertGrandTotals writes the
' grand-total row from these tables.
Imports MelneRia.MiscFunctions
Imports QDAPI
Imports QDAPI.Common
Imports QDAPI.Estimate
Imports SpreadsheetGear
Imports MelneRia
Imports SpreadsheetGear.Snapshots
Imports System.Runtime.InteropServices
Imports LorsaTro.Common
Imports LorsaTro.CommonControls
Imports LorsaTro.Data

Imports Ixdaza.EditorConnector
Imports LorsaTro.Utils

Namespace Quick_Devis.NET
Partial Public Class clReportsWBS
    Inherits clReports
    Implements IEditColumns

    'cells in expanded WS

    'Used only when report type = call offcontract

    'Columns in Primary report
    'those dictionaries give the parallel language

    'These give ColumnChar by PS

    'Column in progress statement
    'The dictionary gives the parallel language

    Protected Overrides Sub FillColumnTables()
        ' Every column index is reset to -1, meaning "not found", on each call, so indices left
        ' from an earlier layout cannot survive. Later tests such as ColumnSellingUnit <> -1
        ' depend on this.
        ColumnOwner = -1
        ColumnGuid = -1
        ColumnMergingDate = -1

        ColumnSourceFile = -1

        ColumnDocument = -1

        ColumnWorkbook = -1
        ColumnHasWBSVariables = -1
        ColumnVariablesWorkbook = -1


        ColumnDescLanguages.Clear()
        ColumnUnitLanguages.Clear()

        ColumnUnit = -1
        ColumnDesc = -1
        ColumnQty = -1
        ColumnItem = -1

        ColumnSellingUnit = -1
        ColumnSellingTotal = -1

        ColumnItems.Clear()
        ColumnDescs.Clear()
        ColumnUnits.Clear()
        ColumnQtys.Clear()

        ColumnDescLanguagesProgress.Clear()
        ColumnUnitLanguagesProgress.Clear()

        ' These two collections are replaced, not cleared, so any reference held to the old
        ' instances keeps the previous contents.
        NotAllowedCols = New Dictionary(Of Integer, String)
        AllowedFieldsInWBS = New List(Of String)
        Dim ws As IWorksheet = estimate.GetWBSWorkbook.Worksheets(1)
        Dim MaxCount As Integer
        ' MaxCount caps the row-1 line number of condensed columns used in the first scan. For
        ' example, a condensed column numbered 9 is skipped with NoIdiq or InIdiqNotInCob, where
        ' the cap is 8, but is kept in any other IDIQ mode, where the cap is 16.
        Select Case estimate.IdiqMode
            Case IdiqModeKind.NoIdiq, IdiqModeKind.InIdiqNotInCob
                MaxCount = 8
            Case Else
                MaxCount = 16
        End Select

        ' The scan starts at column 26 and ends at the first column whose context is not a column
        ' or progress-statement context. Row 6 holds flag letters: H always excludes a column, P
        ' excludes it in a progress statement, and E excludes it otherwise.
        For TestCancelation As Integer = 26 To 1000
            Dim ColCtx As Common.Context = GetContextOfCol(ws, TestCancelation, False)
            Select Case ColCtx
                Case Common.Context.ColumnsCondensed, Common.Context.ColumnsExpanded, Common.Context.ColumnsExpandedField
                    If ws.Cells(6, TestCancelation).Text.Contains("H") Then
                        rem nothing
                    ElseIf estimate.IsProgressStatement AndAlso ws.Cells(6, TestCancelation).Text.Contains("P") Then
                        'nothing
                    ElseIf Not estimate.IsProgressStatement AndAlso ws.Cells(6, TestCancelation).Text.Contains("E") Then
                        rem nothing
                    Else
                        If ColCtx = Common.Context.ColumnsCondensed AndAlso IsNumeric(ws.Cells(1, TestCancelation).Value) AndAlso ws.Cells(1, TestCancelation).Value > MaxCount Then
                            rem do nothing
                        Else
                            ' Row 7 holds the field name and row 0 the line kind. "Expanded" and
                            ' "ExpandedField" are renamed to "User" and "Field" before the "B"
                            ' profile lookup, and a field is allowed only if that profile marks it
                            ' visible.
                            Dim PsProtect = ws.Cells(7, TestCancelation).Text
                            Dim ColLine As String = ws.Cells(0, TestCancelation).Text
                            If ColLine = "Expanded" Then ColLine = "User"
                            If ColLine = "ExpandedField" Then ColLine = "Field"
                            If estimate.UserProfile.GetColumnProfile("B", PsProtect, ColLine, "").Visible = True Then
                                If Not AllowedFieldsInWBS.Contains(ws.Cells(7, TestCancelation).Text) Then AllowedFieldsInWBS.Add(ws.Cells(7, TestCancelation).Text)
                            End If
                        End If
                    End If

                ' Progress-statement columns add nothing to the allowed list. They are handled per
                ' statement in the second scan.
                Case Common.Context.ExpandedProgressStatement, Common.Context.ProgressStatementField
                    'nothing

                Case Else
                    Exit For
            End Select
        Next
        ' These internal WBS fields are always added, so the AllowedFieldsInWBS test further down
        ' never hides them, whatever the user profile says.
        If Not AllowedFieldsInWBS.Contains("WBS_InternalQuantity") Then AllowedFieldsInWBS.Add("WBS_InternalQuantity")
        If Not AllowedFieldsInWBS.Contains("WBS_InternalQuantityOptions") Then AllowedFieldsInWBS.Add("WBS_InternalQuantityOptions")
        If Not AllowedFieldsInWBS.Contains("WBS_IsOption") Then AllowedFieldsInWBS.Add("WBS_IsOption")
        If Not AllowedFieldsInWBS.Contains("WBS_HexIndex") Then AllowedFieldsInWBS.Add("WBS_HexIndex")
        If Not AllowedFieldsInWBS.Contains("WBS_Level") Then AllowedFieldsInWBS.Add("WBS_Level")
        If Not AllowedFieldsInWBS.Contains("WBS_IsAMinute") Then AllowedFieldsInWBS.Add("WBS_IsAMinute")
        If Not AllowedFieldsInWBS.Contains("WBS_ByTotal") Then AllowedFieldsInWBS.Add("WBS_ByTotal")

        ' VarColsMinutes is keyed by field mnemonic. It drives the permission tests below and, for
        ' Minutes reports, the choice of sum columns at the end.
        VarColsMinutes = estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.BoqCob, True, "")

        CondensedRefs = New SortedList(Of Integer, Integer)
        ExpandedRefs = New List(Of ExpandedRefInfo)
        ExpandedProgressStatements = New Dictionary(Of Integer, IWorkbook)
        ' ProgLvls maps the number taken from a column's field extension to the progress statement
        ' used as a key in all the per-statement maps.
        Dim ProgLvls As Dictionary(Of Integer, Integer) = estimate.GetProgressLevels
        ' Unlike the first scan, this one starts at column 0. An unknown context below column 26
        ' is skipped rather than ending the loop.
        For colIndex As Integer = 0 To 1000
            Dim FldMn As String = estimate.GetFieldMnemonic(ExpandedWorksheet.Cells(7, colIndex).Text)
            If VarColsMinutes.ContainsKey(FldMn) = True Then
                Dim ColVar As QDAPI.ColumnDefiner = VarColsMinutes(FldMn)
                ' A CustomColPrint column with Allowed = 0 is marked not allowed and skips the
                ' other permission tests. The GoTo still lets it be classified by context below,
                ' so it keeps its place in the reference tables.
                If ColVar.Allowed = 0 AndAlso ColVar.FromWhichTable = QDAPI.FromWhichTableEnum.CustomColPrint Then
                    NotAllowedCols.Add(colIndex, FldMn)
                    GoTo ShouldBeDone
                End If
            End If

            ' Admins, columns below 26, and estimates with the whole-minutes print flag set bypass
            ' the permission filter entirely.
            If Not estimate.UserProfile.Admin AndAlso colIndex >= 26 AndAlso Not estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.FL_BoqPrintWholeMinutes) Then
                ' Fields whose AllowedDef is 4 are judged only by the "R" profile. All other
                ' fields go through the line-kind and "B" profile tests.
                If VarColsMinutes.ContainsKey(FldMn) AndAlso VarColsMinutes(FldMn).AllowedDef = 4 Then
                    If Not estimate.UserProfile.GetColumnProfile("R", FldMn, "", "").Visible Then NotAllowedCols.Add(colIndex, FldMn)
                Else
                    Dim ColLine As String = ExpandedWorksheet.Cells(0, colIndex).Text
                    If ColLine = "Expanded" Then ColLine = "User"
                    If ColLine = "ExpandedField" Then ColLine = "Field"
                    ' AndAlso binds tighter than OrElse. The branch is entered when the raw row-0
                    ' text is none of Field, User or Minutes, or when AllowedByPermission rejects
                    ' the field. Because the raw text is tested, "Expanded" and "ExpandedField"
                    ' columns enter it.
                    If ExpandedWorksheet.Cells(0, colIndex).Text <> "Field" AndAlso ExpandedWorksheet.Cells(0, colIndex).Text <> "User" AndAlso ExpandedWorksheet.Cells(0, colIndex).Text <> "Minutes" OrElse Not AllowedByPermission(FldMn) Then
                        ' In Minutes reports the condensed mnemonics are swapped for their WBS
                        ' equivalents, so they are judged by WBS field visibility. The swapped
                        ' name is also what gets stored in NotAllowedCols.
                        If ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes AndAlso ExpandedWorksheet.Cells(0, colIndex).Text = "Condensed" Then
                            Select Case FldMn
                                Case "LineNumber"
                                    FldMn = "WBS_Item"
                                Case "Description"
                                    FldMn = "WBS_Description"
                                Case "Quantity"
                                    FldMn = "WBS_Quantity"
                                Case "Unit"
                                    FldMn = "WBS_Unit"
                            End Select
                        End If

                        ' A column stays allowed only if its "B" profile is visible and it is also
                        ' in AllowedFieldsInWBS. Failing either test adds it to NotAllowedCols.
                        If Not estimate.UserProfile.GetColumnProfile("B", FldMn, ColLine, "").Visible Then
                            NotAllowedCols.Add(colIndex, FldMn)
                        Else
                            If Not AllowedFieldsInWBS.Contains(FldMn) Then
                                NotAllowedCols.Add(colIndex, FldMn)
                            End If
                        End If
                    End If
                End If
            End If

ShouldBeDone:

            Dim Currentline As Integer
            If IsNumeric(ExpandedWorksheet.Cells(1, colIndex).Value) Then
                Currentline = CInt(ExpandedWorksheet.Cells(1, colIndex).Value)
            End If
            ' The column's context decides which tables it joins. This happens whether or not the
            ' column was marked not allowed above.
            Dim ColContext As Common.Context = GetContextOfCol(ExpandedWorksheet, colIndex, False)
            Select Case ColContext
                Case Common.Context.ColumnsCondensed
                    ' CondensedRefs maps a report column to its row-1 line number, which is 0 when
                    ' row 1 is not numeric. Line numbers 0 to 3 mark item, description, unit and
                    ' quantity, and 7 and 8 mark selling unit and selling total.
                    CondensedRefs.Add(colIndex, Currentline)
                    Select Case Currentline
                        Case 0
                            ColumnItem = colIndex
                            ' The scalar index takes the last matching column, but the
                            ' per-statement dictionary keeps the first one found for the current
                            ' progress statement.
                            If Not ColumnItems.ContainsKey(estimate.ProgressStatement) Then
                                ColumnItems.Add(estimate.ProgressStatement, colIndex)
                            End If

                        Case 1
                            ColumnDesc = colIndex
                            If Not ColumnDescs.ContainsKey(estimate.ProgressStatement) Then
                                ColumnDescs.Add(estimate.ProgressStatement, colIndex)
                            End If

                        Case 2
                            ColumnUnit = colIndex
                            If Not ColumnUnits.ContainsKey(estimate.ProgressStatement) Then
                                ColumnUnits.Add(estimate.ProgressStatement, colIndex)
                            End If

                        Case 3
                            ColumnQty = colIndex
                            If Not ColumnQtys.ContainsKey(estimate.ProgressStatement) Then
                                ColumnQtys.Add(estimate.ProgressStatement, colIndex)
                            End If

                        Case 7
                            ColumnSellingUnit = colIndex
                        Case 8
                            ColumnSellingTotal = colIndex
                    End Select
                    ' MaxCol ends up as the last column with a recognised context. It is the upper
                    ' bound for the formula and Minutes loops below.
                    MaxCol = colIndex

                Case Common.Context.ExpandedProgressStatement, Common.Context.ProgressStatementField
                    ' The extension of the row-7 name is stripped of "$" and has "_" replaced by
                    ' "-". If the result is numeric it is the statement number: "$3" gives 3 and
                    ' "_2" gives -2. A non-numeric extension means the column belongs to the
                    ' current WBS, handled in the Else branch.
                    Dim NormPS As String = estimate.GetExtension(ExpandedWorksheet.Cells(7, colIndex).Text).Replace("$", "").Replace("_", "-")
                    Dim PSNO As Integer = 99
                    If IsNumeric(NormPS) Then
                        PSNO = CInt(NormPS)


                        ' A statement number missing from ProgLvls leaves the column out of every
                        ' per-statement table.
                        If ProgLvls.ContainsKey(PSNO) Then
                            Dim ActualProgressStatement As Integer = ProgLvls(PSNO)
                            ' Each progress-statement workbook is loaded only once and cached. The
                            ' first load also reserves key 0 with Nothing.
                            If ExpandedProgressStatements.ContainsKey(ActualProgressStatement) = False Then
                                Dim NewWb As IWorkbook = estimate.GetWbsWorkbook2(ActualProgressStatement)
                                ExpandedProgressStatements.Add(ActualProgressStatement, NewWb)
                                If ExpandedProgressStatements.ContainsKey(0) = False Then ExpandedProgressStatements.Add(0, Nothing)
                            End If

                            Dim RefInfo As New ExpandedRefInfo
                            RefInfo.ColInReport = colIndex
                            RefInfo.ExpandedWorkbook = ExpandedProgressStatements(ActualProgressStatement)

                            RefInfo.ProgressStatement = ActualProgressStatement
                            RefInfo.ColumnID = FldMn
                            ' The matching source column is looked up by mnemonic, by the row-8
                            ' mnemonic, by the row-9 text, and by whether row 6 carries W. A
                            ' result of -1 adds no ExpandedRef, but the column is still registered
                            ' in the maps below.
                            Dim ColExpd As Integer = FindColumnInExpanded(RefInfo.ExpandedWorkbook.Worksheets(1), FldMn, estimate.GetFieldMnemonic(ExpandedWorksheet.Cells(8, colIndex).Text), ExpandedWorksheet.Cells(9, colIndex).Text, ExpandedWorksheet.Cells(6, colIndex).Text.Contains("W"))
                            If ColExpd <> -1 Then
                                RefInfo.ColInExpanded = ColExpd
                                RefInfo.AlternativColInExpanded = RefInfo.ColInExpanded
                                ' For call-off reports in COB or IDIQ mode, a before-coefficient
                                ' price column also records the matching after-coefficient column.
                                ' If that column is not found, AlternativColInExpanded stays equal
                                ' to ColInExpanded.
                                If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract Then
                                    If estimate.IdiqMode = IdiqModeKind.InCob OrElse estimate.IdiqMode = IdiqModeKind.InIdiq Then


                                        Dim AlternativeColumnName As String = ""
                                        Select Case FldMn
                                            Case "WBS_SellingPriceBeforeCoeffPerUnit"
                                                AlternativeColumnName = "WBS_SellingPricePerunit"
                                            Case "WBS_SellingPriceBeforeCoeffTotal"
                                                AlternativeColumnName = "WBS_SellingPriceTotal"
                                        End Select
                                        If AlternativeColumnName <> "" Then
                                            Dim AltColExpd As Integer = FindColumnInExpanded(RefInfo.ExpandedWorkbook.Worksheets(1), AlternativeColumnName, estimate.GetFieldMnemonic(ExpandedWorksheet.Cells(8, colIndex).Text), ExpandedWorksheet.Cells(9, colIndex).Text, ExpandedWorksheet.Cells(6, colIndex).Text.Contains("W"))
                                            If AltColExpd <> -1 Then
                                                RefInfo.AlternativColInExpanded = AltColExpd
                                            End If
                                        End If
                                    End If

                                End If

                                ' The ref is dropped only for WBS or call-off reports with
                                ' detailed rows, when the source column has no W flag, and the
                                ' column is a progress-statement field or an expanded statement
                                ' column whose row 8 contains "E".
                                If ReportSettings.ReportTypeIsWBSOrCoC = False OrElse ReportSettings.MustReportDetailedrows = False OrElse RefInfo.ExpandedWorkbook.Worksheets(1).Cells(6, ColExpd).Text.Contains("W") OrElse (Not ColContext = Common.Context.ProgressStatementField AndAlso Not (ColContext = Common.Context.ExpandedProgressStatement AndAlso ExpandedWorksheet.Cells(8, colIndex).Text.Contains("E"))) Then
                                    ExpandedRefs.Add(RefInfo)
                                End If
                            End If




                            ' For each statement, the first item, description, quantity or unit
                            ' column found wins. Any other field is checked for being a translated
                            ' description or unit column, and its language is recorded per column.
                            Select Case FldMn
                                Case "WBS_Item"
                                    If Not ColumnItems.ContainsKey(ActualProgressStatement) Then
                                        ColumnItems.Add(ActualProgressStatement, colIndex)
                                    End If
                                Case "WBS_Description"
                                    If Not ColumnDescs.ContainsKey(ActualProgressStatement) Then
                                        ColumnDescs.Add(ActualProgressStatement, colIndex)
                                    End If
                                Case "WBS_Quantity"
                                    If Not ColumnQtys.ContainsKey(ActualProgressStatement) Then
                                        ColumnQtys.Add(ActualProgressStatement, colIndex)
                                    End If
                                Case "WBS_Unit"
                                    If Not ColumnUnits.ContainsKey(ActualProgressStatement) Then
                                        ColumnUnits.Add(ActualProgressStatement, colIndex)
                                    End If
                                Case Else
                                    Dim LanguageFromColNm As String = ""
                                    Select Case frmSpecialColumn.GetSpecialColumnType(FldMn, LanguageFromColNm)
                                        Case frmSpecialColumn.SpecialColumnType.DescriptionColumn
                                            If Not ColumnDescLanguagesProgress.ContainsKey(ActualProgressStatement) Then
                                                ColumnDescLanguagesProgress.Add(ActualProgressStatement, New Dictionary(Of Integer, String))
                                            End If
                                            ColumnDescLanguagesProgress(ActualProgressStatement).Add(colIndex, LanguageFromColNm)
                                        Case frmSpecialColumn.SpecialColumnType.UnitColumn
                                            If Not ColumnUnitLanguagesProgress.ContainsKey(ActualProgressStatement) Then
                                                ColumnUnitLanguagesProgress.Add(ActualProgressStatement, New Dictionary(Of Integer, String))
                                            End If
                                            ColumnUnitLanguagesProgress(ActualProgressStatement).Add(colIndex, LanguageFromColNm)
                                    End Select
                            End Select
                        End If
                    Else
                        ' A non-numeric extension reads from the current WBS workbook and is
                        ' tagged as progress statement 0. The keep rule below has no row-8 "E"
                        ' test.
                        Dim RefInfo As New ExpandedRefInfo
                        RefInfo.ColInReport = colIndex
                        RefInfo.ExpandedWorkbook = ExpandedWBSWorksheet.Workbook

                        RefInfo.ProgressStatement = 0
                        RefInfo.ColumnID = FldMn
                        Dim ColExpd As Integer = FindColumnInExpanded(ExpandedWBSWorksheet, FldMn, estimate.GetFieldMnemonic(ExpandedWorksheet.Cells(8, colIndex).Text), ExpandedWorksheet.Cells(9, colIndex).Text, ExpandedWorksheet.Cells(6, colIndex).Text.Contains("W"))
                        If ColExpd <> -1 Then
                            RefInfo.ColInExpanded = ColExpd
                            RefInfo.AlternativColInExpanded = RefInfo.ColInExpanded
                            If ReportSettings.ReportTypeIsWBSOrCoC = False OrElse ReportSettings.MustReportDetailedrows = False OrElse Not ColContext = Common.Context.ProgressStatementField OrElse RefInfo.ExpandedWorkbook.Worksheets(1).Cells(6, ColExpd).Text.Contains("W") Then
                                ExpandedRefs.Add(RefInfo)
                            End If
                        End If

                        ' Language columns found here are filed under the estimate's current
                        ' progress statement, not under statement 0.
                        Dim LanguageFromColNm2 As String = ""
                        Select Case frmSpecialColumn.GetSpecialColumnType(FldMn, LanguageFromColNm2)
                            Case frmSpecialColumn.SpecialColumnType.DescriptionColumn
                                If Not ColumnDescLanguagesProgress.ContainsKey(estimate.ProgressStatement) Then
                                    ColumnDescLanguagesProgress.Add(estimate.ProgressStatement, New Dictionary(Of Integer, String))
                                End If
                                ColumnDescLanguagesProgress(estimate.ProgressStatement).Add(colIndex, LanguageFromColNm2)
                            Case frmSpecialColumn.SpecialColumnType.UnitColumn
                                If Not ColumnUnitLanguagesProgress.ContainsKey(estimate.ProgressStatement) Then
                                    ColumnUnitLanguagesProgress.Add(estimate.ProgressStatement, New Dictionary(Of Integer, String))
                                End If
                                ColumnUnitLanguagesProgress(estimate.ProgressStatement).Add(colIndex, LanguageFromColNm2)
                        End Select
                    End If
                    MaxCol = colIndex

                ' Plain expanded columns only move MaxCol forward.
                Case Common.Context.ColumnsExpanded
                    MaxCol = colIndex
                Case Common.Context.ColumnsExpandedField
                    ' Metadata columns are found by their exact row-7 name. Any other field column
                    ' may be a translated description or unit column, which is recorded both in
                    ' the flat map and under the current progress statement.
                    Select Case ExpandedWorksheet.Cells(7, colIndex).Text
                        Case "_MergingDate"
                            ColumnMergingDate = colIndex

                        Case "_SourceFile"
                            ColumnSourceFile = colIndex

                        Case "_Owner"
                            ColumnOwner = colIndex

                        Case "_MergeId"
                            ColumnGuid = colIndex

                        Case "_Document"
                            ColumnDocument = colIndex

                        Case "_Workbook"
                            ColumnWorkbook = colIndex

                        Case "_HasWBSVariables"
                            ColumnHasWBSVariables = colIndex

                        Case "_VariablesWorkbook"
                            ColumnVariablesWorkbook = colIndex
                        Case Else
                            Dim LanguageFromColName As String = ""
                            Select Case frmSpecialColumn.GetSpecialColumnType(ExpandedWorksheet.Cells(7, colIndex).Text, LanguageFromColName)
                                Case frmSpecialColumn.SpecialColumnType.DescriptionColumn
                                    ColumnDescLanguages.Add(colIndex, LanguageFromColName)
                                    If Not ColumnDescLanguagesProgress.ContainsKey(estimate.ProgressStatement) Then
                                        ColumnDescLanguagesProgress.Add(estimate.ProgressStatement, New Dictionary(Of Integer, String))
                                    End If
                                    ColumnDescLanguagesProgress(estimate.ProgressStatement).Add(colIndex, LanguageFromColName)
                                Case frmSpecialColumn.SpecialColumnType.UnitColumn
                                    ColumnUnitLanguages.Add(colIndex, LanguageFromColName)
                                    If Not ColumnUnitLanguagesProgress.ContainsKey(estimate.ProgressStatement) Then
                                        ColumnUnitLanguagesProgress.Add(estimate.ProgressStatement, New Dictionary(Of Integer, String))
                                    End If
                                    ColumnUnitLanguagesProgress(estimate.ProgressStatement).Add(colIndex, LanguageFromColName)
                            End Select

                    End Select
                    MaxCol = colIndex

                Case Else
                    ' A column of unknown context at or after 26 ends the scan, so nothing past
                    ' the first gap is ever classified.
                    If colIndex >= 26 Then
                        Exit For
                    End If
            End Select
        Next

        ' Selling pairs exist only for call-off reports. The condensed unit/total pair is added
        ' when both were found, and then every per-unit ref is paired with the total ref of the
        ' same progress statement, keyed by report column.
        SellingUnitTotalPairs = New Dictionary(Of Integer, Integer)
        If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract Then
            If ColumnSellingUnit <> -1 AndAlso ColumnSellingTotal <> -1 Then SellingUnitTotalPairs.Add(ColumnSellingUnit, ColumnSellingTotal)

            For Each RefA As ExpandedRefInfo In ExpandedRefs
                If RefA.ColumnID = "WBS_SellingPriceBeforeCoeffPerUnit" Then
                    For Each RefB As ExpandedRefInfo In ExpandedRefs
                        If RefB.ColumnID = "WBS_SellingPriceBeforeCoeffTotal" AndAlso RefB.ProgressStatement = RefA.ProgressStatement Then
                            SellingUnitTotalPairs.Add(RefA.ColInReport, RefB.ColInReport)
                        End If
                    Next
                End If
            Next
        End If

        ' Runs only after every reference table above has been filled.
        CreatePosOnScreenRefs()

        ' The lists are reset for every report type, but only WBS, call-off and Minutes reports
        ' fill them. Any other type returns with them empty.
        FillVars.UserColsWithSum = New List(Of Integer)
        FillVars.UserColsWithFormula = New Dictionary(Of Integer, String)
        FillVars.UserColsWithFormatting = New List(Of Integer)
        Select Case ReportSettings.ReportType
            Case clReportSettings.ReportTypes.WBS, clReportSettings.ReportTypes.CallOffContract, clReportSettings.ReportTypes.Minutes
                rem
            Case Else
                Exit Sub
        End Select
        'find for given ranges the cols with formulas. We must build formulas in the report for these cols
        For ColIndx As Integer = 26 To Me.MaxCol
            ' For expanded field columns, a row-3 name starting with "Sum", or a W flag in row 6,
            ' marks a sum column, and otherwise a name starting with "Formula" stores that name.
            ' "Formatting" is checked separately, so a name like "SumFormatting" lands in both the
            ' sum and formatting lists. Other contexts count only the W flag.
            Select Case GetContextOfCol(ExpandedWorksheet, ColIndx, False)
                Case Common.Context.ColumnsExpandedField
                    Dim ColName As String = ExpandedWorksheet.Cells(3, ColIndx).Text
                    If ColName.StartsWith("Sum") OrElse ExpandedWorksheet.Cells(6, ColIndx).Text.Contains("W") Then
                        FillVars.UserColsWithSum.Add(ColIndx)
                    ElseIf ColName.StartsWith("Formula") Then
                        FillVars.UserColsWithFormula.Add(ColIndx, ColName)
                    End If
                    If ColName.Contains("Formatting") Then
                        FillVars.UserColsWithFormatting.Add(ColIndx)
                    End If
                Case Else
                    If ExpandedWorksheet.Cells(6, ColIndx).Text.Contains("W") Then
                        FillVars.UserColsWithSum.Add(ColIndx)
                    End If
            End Select
        Next
        ' Minutes reports locate item, description, unit and quantity by plain field name from
        ' column 26 on. This overwrites the scalar indices set earlier, while the dictionaries
        ' keep their earlier entries.
        If ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes Then
            Dim SumFields As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
            estimate.AddSumFields(SumFields, False)
            For ColIndx As Integer = 26 To Me.MaxCol
                Select Case ExpandedWorksheet.Cells(7, ColIndx).Text
                    Case "Description"
                        ColumnDesc = ColIndx
                        If Not ColumnDescs.ContainsKey(estimate.ProgressStatement) Then
                            ColumnDescs.Add(estimate.ProgressStatement, ColIndx)
                        End If
                    Case "Unit"
                        ColumnUnit = ColIndx
                        If Not ColumnUnits.ContainsKey(estimate.ProgressStatement) Then
                            ColumnUnits.Add(estimate.ProgressStatement, ColIndx)
                        End If
                    Case "Quantity"
                        ColumnQty = ColIndx
                        If Not ColumnQtys.ContainsKey(estimate.ProgressStatement) Then
                            ColumnQtys.Add(estimate.ProgressStatement, ColIndx)
                        End If
                    Case "LineNumber"
                        ColumnItem = ColIndx
                        If Not ColumnItems.ContainsKey(estimate.ProgressStatement) Then
                            ColumnItems.Add(estimate.ProgressStatement, ColIndx)
                        End If
                End Select
                ' A field becomes a sum column when it is both a Minutes column definition and one
                ' of the estimate's sum fields. Columns with an empty name are skipped.
                Select Case ExpandedWorksheet.Cells(7, ColIndx).Text
                    Case vbNullString
                        rem nothing
                    Case Else
                        If VarColsMinutes.ContainsKey(ExpandedWorksheet.Cells(7, ColIndx).Text) AndAlso SumFields.ContainsKey(ExpandedWorksheet.Cells(7, ColIndx).Text) Then
                            FillVars.UserColsWithSum.Add(ColIndx)
                        End If
                End Select
            Next
        End If

    End Sub

    Friend Function InsertGrandTotals(ByVal CurrentRow As Integer) As Integer
        ' Fixed numbers are stored in columns 16 and 15 of this row in DetailedValues before the
        ' headers and totals are written.
        DetailedValues.SetNumber(CurrentRow, 16, 2)
        DetailedValues.SetNumber(CurrentRow, 15, 6)

        Dim Level1BranchRow As Integer = 0
        ' A level-1 branch row is looked up only when totals are shown in branches and the report
        ' is not a call-off contract. Otherwise it stays 0, which the calls below take to mean no
        ' branch row.
        If ReportSettings.ReportShowTotalsInBranch AndAlso Not ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract Then
            Level1BranchRow = GetHeaderRow(FillVarsBase.CurrentRowInexpanded, False)
        End If
        FillColumnHeadersLocal(CurrentRow, Level1BranchRow)
        ' The same branch row is passed on, so the total row can also be placed in the branch row
        ' when there is one.
        CreateSumEntryOnTotal(CurrentRow, True, False, False, Level1BranchRow)

        ' Only a real branch row is formatted, as an inserted BOQ row.
        If Level1BranchRow > 0 Then
            FormatRow(Level1BranchRow, Common.Context.BqInsertedRow, Nothing, True, True, False)
        End If
        ' The function returns 3 on every path, whichever branch was taken.
        Return 3
    End Function
End Class
End Namespace
