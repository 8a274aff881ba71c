Imports SpreadsheetGear
Imports LorsaTro.Common
Imports Microsoft.VisualBasic.FileIO
Imports System.Linq
Imports LorsaTro.Data
Imports System.Drawing
Imports System.Globalization
Imports Ixdaza.CommonApi
Imports QDAPI
Imports System.ComponentModel
Imports Qdv.ManagementBridge
Imports Ixdaza.Macro

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands


#Region "Variables"

#End Region

    ''' <summary>
    ''' Updates the definition in the Wbs Workbook for the breakdown field specified
    ''' </summary>
    ''' <param name="newFieldDef"></param>
    ''' <param name="oldFieldDef"></param>
    ''' <param name="hintColumnIndex">Parameter used to locate the field column when its field id is not a valid numeric ID.
    ''' It is mainly used when an action from user updates the field name (either directly in BoQ, either in Field Properties Editor),
    ''' in which case a temporary field id is used to be able to find the corresponding column</param>
    ''' <param name="refreshHeaders"></param>
    ''' <returns>The total number of columns that were created for this field.
    ''' Indeed if the breakdown field kind is "Multiple fields" and has breakdown values,
    ''' one field "Total" will automatically be created.
    ''' So this method returns the number of columns that were created in the BoQ, or
    ''' 0 if some problem occurred during updating</returns>
    ''' <remarks></remarks>
    Private Function UpdateBreakdownFieldColumnInExpanded(ByVal newFieldDef As QDAPI.WbsField, ByVal oldFieldDef As QDAPI.WbsField, ByVal hintColumnIndex As Integer, refreshHeaders As Boolean, reloadMinutesData As Boolean) As Integer
        If newFieldDef.Kind = WbsFieldKind.BreakdownField AndAlso newFieldDef.BreakdownInfo.Kind = WbsBreakdownFieldKind.Normal Then
            Dim column As Integer = GetColumnForFieldInExpanded(newFieldDef.NumericID, True)
            If column < 0 Then
                ' Only columns 26 to 255 are accepted as a hint, because the first 26 columns are
                ' reserved. Any other hint means the field cannot be located and 0 is returned.
                If hintColumnIndex >= 26 AndAlso hintColumnIndex <= 255 Then
                    ' In the context of a rename action, we use the hint column index
                    column = hintColumnIndex
                Else
                    Return 0
                End If
            End If

            Dim nbCols As Integer = 1
            Try
                wbView.BeginUpdate()
                frmEstimate.UnprotectBOQ()

                If oldFieldDef Is Nothing OrElse Not oldFieldDef.Equals(newFieldDef) Then
                    Dim oldColsCount As Integer = QDAPI.WbsFieldsRepository.GetBreakdownFieldSubColumnsCount(ExpandedWorksheet, column)
                    ' A field always occupies at least one column, so a count of 0 is treated as
                    ' 1.
                    If oldColsCount = 0 Then oldColsCount = 1
                    If oldColsCount > 1 AndAlso newFieldDef.BreakdownInfo.MasterBreakdown.ShowMultipleFields Then
                        ' We mark the positions of all columns currently present in the BoQ, because columns associated to
                        ' "breakdown values" that are not in the current readonly field definition (<master breakdown>.BreakdownByDiscreteValues)
                        ' will be lost, whereas columns associated to existing breakdown values will retain their position in the BoQ, relative to 
                        ' other columns even if they are moved. This is necessary to be able to copy the formulas correcly below
                        For Each childField As WbsField In newFieldDef.BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues
                            ' Every discrete value is shifted up by 300 first. Values matched in
                            ' row 9 below then get their real column index, and unmatched ones
                            ' keep a shifted position that cannot collide with it.
                            childField.Formatting.ColumnPosition += 300
                        Next

                        For index As Integer = column To column + oldColsCount - 1
                            Dim discreteValue As String = ExpandedWorksheet.Cells(9, index).Text
                            Dim discreteValueField As WbsField = newFieldDef.BreakdownInfo.MasterBreakdown.GetDiscreteValue(discreteValue)
                            If discreteValueField IsNot Nothing Then
                                discreteValueField.Formatting.ColumnPosition = index
                            End If
                        Next

                    End If

                    ' The header stays unmerged while columns are inserted or deleted. MergeHeader
                    ' runs only after the definition is written, so the merge spans the new column
                    ' count.
                    UnMergeHeader()

                    If newFieldDef.BreakdownInfo.MasterBreakdown.ShowMultipleFields Then
                        nbCols = newFieldDef.BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues.Count()
                    End If

                    ' If the number of columns has changed, insert or delete some columns to adapt the BoQ to the 
                    ' updated field definition
                    If nbCols > oldColsCount Then
                        ' More columns are needed (because now there are actual breakdown values, and initially there was no breakdown value)
                        ExpandedWorksheet.Range(0, column, 0, column + (nbCols - oldColsCount) - 1).EntireColumn.Insert()
                        GetValidRange(ValidRangeType.ForMoveColumns, ExpandedWorksheet.Range(0, column, 0, column + (nbCols - oldColsCount) - 1).EntireColumn).Locked = True
                    ElseIf nbCols < oldColsCount Then
                        ' Less columns are needed (because now there is no breakdown value, and initially there where breakdown values)
                        ExpandedWorksheet.Range(0, column, 0, column + (oldColsCount - nbCols) - 1).EntireColumn.Delete()
                    End If
                End If

                WriteWbsFieldDefinitionToWbsWorkbook(newFieldDef, ExpandedWorksheet, column)

                MergeHeader()
                If oldFieldDef Is Nothing OrElse oldFieldDef.EditContext <> newFieldDef.EditContext Then
                    ' We refresh edit protection data if necessary
                    For index As Integer = column To column + nbCols - 1
                        UnlockEditableFieldsForColumn(index)
                    Next
                End If

                If oldFieldDef Is Nothing OrElse Not oldFieldDef.Equals(newFieldDef) Then
                    ' There are actual modifications in the field definition: we need to reinitialize all columnnumericId Tables
                    FillColumnTables()
                    If refreshHeaders Then
                        FillColumnHeaders()
                    End If
                End If
                frmEstimate.ProtectBOQ()

                ' If the new field that was formatted is a field that has corresponding values in the Minutes sheets, and if its EntryDef
                ' does not allow edit in BoQ, then we tag the column as "not updated" so that the data in this column is loaded again from the Minutes during
                ' next refresh
                If reloadMinutesData Then
                    Dim setNotLoaded As Boolean = False
                    Dim fieldMnemo As String = newFieldDef.BreakdownInfo.MasterBreakdown.BreakdownMainField
                    Dim columnDefiner As ColumnDefiner
                    If Me.MinutesFields.ContainsKey(fieldMnemo) Then
                        columnDefiner = MinutesFields(fieldMnemo)
                        ' The column is reloaded only when bit 8 of AllowEntryDef is clear and the
                        ' column is not HAS_REFERENCE_IN_BOQ. Fields absent from MinutesFields are
                        ' always reloaded.
                        If (columnDefiner.AllowEntryDef And 8) = 0 AndAlso columnDefiner.ColumnId <> "HAS_REFERENCE_IN_BOQ" Then
                            ' If the field is editable in BoQ, we leave the column loaded as it is, because we do not want to erase data entered by user in BoQ
                            setNotLoaded = True
                        End If
                    Else
                        setNotLoaded = True
                    End If

                    If setNotLoaded Then
                        frmEstimate.EstimateCalc.LoadUserColsInBoQ(True)
                    End If
                End If

            Finally
                ' Runs even on failure, so every BeginUpdate is balanced.
                wbView.EndUpdate()
            End Try
            Return nbCols
        End If
        Return 0
    End Function

    Private Sub SetColumnFormula(ByVal formula As String, ByVal column As Integer, ByVal OverwriteValues As Boolean)
        Try
            ' Calculation stays manual during the per-row writes. Finally recalculates once and
            ' restores automatic mode, even on failure.
            wbView.ActiveWorkbookSet.Calculation = Calculation.Manual

            Dim rowsInfo As clBoq.RowInfo = GetRowsInfo()
            Dim firstRowC As Integer = rowsInfo.FirstRowInCondensed
            Dim lastRowC As Integer = rowsInfo.LastRowInCondensed

            For indexC As Integer = firstRowC To lastRowC
                ' Condensed column 221 is empty for rows that are skipped. A value of 1 marks a
                ' row that gets the formula, and any other value clears the cell. Column 226 holds
                ' the 1-based Expanded row, so 15 maps to row index 14.
                If CondensedValues(indexC, 221) IsNot Nothing Then
                    Dim IndexE As Integer = CInt(CondensedValues(indexC, 226).Number - 1)
                    If CondensedValues(indexC, 221).Number = 1R Then
                        ' Unless OverwriteValues is set, only cells already holding a formula are
                        ' replaced, so constants typed by the user are kept.
                        If OverwriteValues OrElse ExpandedWorksheet.Cells(IndexE, column).Formula.StartsWith("=") Then

                            ' Get the mnemonic of the field that should be used as reference from the actual ColumnId of the column
                            Dim wbsField As WbsField = GetFieldBelongingToColumnInExpanded(column)
                            Dim newFormula As String = formula
                            If wbsField IsNot Nothing Then
                                Dim fParentalID As String = wbsField.ConstructedID
                                ' When no field owns the column, the formula is written
                                ' unconverted.
                                newFormula = ConvertFieldFormulaToExcelFormula(newFormula, IndexE, fParentalID)

                                newFormula = QDAPI.Common.FormatFormulaToCurrentCulture(newFormula)
                            End If

                            If newFormula.ToUpper().Contains("GLV_") OrElse newFormula.ToUpper().Contains("SYS_") OrElse newFormula.ToUpper().Contains("PMP_") OrElse newFormula.ToUpper().Contains("MGT_") Then
                                Dim lGlobalVarsInProject As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = estimate.GetGlobalVariables(-1)

                                ' Global variables should not be taken into account during conversion to Excel reference: we add names to the workbook to avoid breaking formula
                                For Each varName As String In lGlobalVarsInProject.Keys
                                    If newFormula.ToUpper().Contains(varName.ToUpper()) Then
                                        ' The names are added as =N/A() placeholders and then
                                        ' filled with values. They must exist before the formula
                                        ' is assigned below. Matching is by substring,
                                        ' case-insensitive.
                                        ExpandedWorksheet.Workbook.Names.Add(varName, "=N/A()")
                                    End If
                                Next
                                estimate.FillWorkBookWithGlobalVariables(ExpandedWorksheet.Workbook)
                            End If

                            ExpandedWorksheet.Cells(IndexE, column).Formula = newFormula
                        End If
                    Else
                        ExpandedWorksheet.Cells(IndexE, column).Value = ""
                    End If
                End If
            Next
            ' Now we update the corresponding sum fields
            CreateSumFields(column, False)
        Finally
            wbView.ActiveWorkbookSet.Calculate()
            wbView.ActiveWorkbookSet.Calculation = Calculation.Automatic
        End Try
    End Sub

    Private Function ConvertFieldFormulaToExcelFormula(formula As String, row As Integer, ByVal fieldConstructedId As String) As String
        ' Splitting Id to get rid of prefix indicating whether the field should be taken at detailed level or not
        fieldConstructedId = fieldConstructedId.Split("+"c)(0)
        ' Converting formula "Field mnemonic" to excel formula "Excel column"
        Dim columnDefiner As ColumnDefiner
        columnDefiner = Nothing
        If Not MinutesFields.TryGetValue(fieldConstructedId, columnDefiner) Then
            ' Mnemonics unknown to MinutesFields get a definer with an empty SetOfFields.
            columnDefiner = CreateFakeColumnDefiner(fieldConstructedId)
        End If

        Dim listFieldsExpected As List(Of String) = estimate.GetReferencedFields(columnDefiner, formula, False)

        For Each refField As String In listFieldsExpected

            Dim fieldColIndex As Integer = -1 ' Column number in Expanded BoQ

            ' References starting with "#" are never resolved and stay in the formula as they are.
            If Not refField.StartsWith("#") Then
                Dim fieldIdToCheck As String = refField
                ' Only the part before "|" identifies the column.
                Dim idxOfSep As Integer = fieldIdToCheck.IndexOf("|"c)
                If idxOfSep >= 0 Then
                    fieldIdToCheck = fieldIdToCheck.Substring(0, idxOfSep)
                End If

                fieldColIndex = GetColumnForFieldInExpanded(fieldIdToCheck, False)
            End If

            If fieldColIndex >= 0 Then
                ' The replacement is tied to the row, so each row gets its own cell reference. For
                ' example, refField "ABC" found in a column becomes that column's letters followed
                ' by "5" when row is 4, because row is 0-based and Excel rows are 1-based. The
                ' whole bracketed text, including any "|" suffix, is replaced. References that are
                ' not found keep their brackets.
                formula = formula.Replace("[" & refField & "]", QDAPI.Common.GetColumnAsLetters(fieldColIndex) & (row + 1).ToString())

            End If
        Next

        Return formula
    End Function

    Private Function CreateFakeColumnDefiner(colMnemonic As String) As ColumnDefiner
        Dim retDef As New ColumnDefiner()
        retDef.ColumnId = colMnemonic
        retDef.SetOfFields = ""
        Return retDef
    End Function

    ''' <summary>
    ''' Finds the column matching the given field
    ''' </summary>
    ''' <param name="worksheet"></param>
    ''' <param name="ColumnID"></param>
    ''' <param name="BreakdownField"></param>
    ''' <param name="BreakdownValue"></param>
    ''' <param name="ShowTotal"></param>
    ''' <param name="CheckOnlyColumnID">False by default. if True function just check "ColumnID" presence</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FindColumn(ByVal worksheet As IWorksheet, ByVal ColumnID As String, ByVal BreakdownField As String, ByVal BreakdownValue As String, ShowTotal As Boolean, Optional CheckOnlyColumnID As Boolean = False) As Integer
        Dim i As Integer

        ' Start index has been reduced from 32 to 26 for Wbs columns (1st 26 columns being now reserved for NumericID)
        For i = 26 To 1000
            If worksheet.Cells(0, i).Text = "" Then
                Exit For
            End If
            ' Header rows are used as follows: row 7 holds the column ID, row 8 the breakdown
            ' field, row 9 the breakdown value, and row 6 flags, where "W" marks a total.
            If CheckOnlyColumnID OrElse ColumnID = "WBS_Description" Then
                If worksheet.Cells(7, i).Text = ColumnID Then
                    Return i
                End If
            ElseIf ColumnID.StartsWith("Description".ToUpper() & "_") OrElse ColumnID.StartsWith("Unit".ToUpper() & "_") Then
                If worksheet.Cells(7, i).Text = ColumnID Then
                    Return i
                End If
            Else
                ' ShowTotal must equal whether row 6 contains "W", so a total column and its
                ' detail column are never confused.
                If worksheet.Cells(7, i).Text = ColumnID AndAlso worksheet.Cells(8, i).Text = BreakdownField AndAlso worksheet.Cells(9, i).Text = BreakdownValue AndAlso worksheet.Cells(6, i).Text.Contains("W") = ShowTotal Then
                    Return i
                End If
            End If
        Next i

        Return -1
    End Function


    Friend Sub ShapeAction(ByVal Cell As IRange)
        Dim FlaggedAsCollapsedCol As New List(Of Integer)

        ' Get the BoQCollapsedCols information from the project and add it to the List
        Dim boqCollapsedColsString As String = frmEstimate.BoQCollapsedCols
        ' The stored value is a comma-separated list of numeric IDs. Non-numeric items are
        ' skipped, so an empty string gives an empty list.
        Dim tempArray As String() = boqCollapsedColsString.Split(New Char() {","c})
        For Each item As String In tempArray
            If IsNumeric(item) Then
                FlaggedAsCollapsedCol.Add(CType(item, Integer))
            End If
        Next

        Dim FlaggedAsShowCol As New List(Of Integer)
        ' Get the BoQShowColsWhenCollapsed information from the project and add it to the List
        Dim boqShowColsWhenCollapsedString As String = frmEstimate.BoQShowColsWhenCollapsed
        tempArray = boqShowColsWhenCollapsedString.Split(New Char() {","c})
        For Each item As String In tempArray
            If IsNumeric(item) Then
                FlaggedAsShowCol.Add(CType(item, Integer))
            End If
        Next

        Dim CurrentCol As Integer = Cell.Column
        ' Row 1 holds each column's numeric ID. When the clicked column is a "show when collapsed"
        ' column, the toggle is redirected to the first column of its row-10 merge area that is
        ' visible or already collapsed. That way the whole group toggles as one.
        If FlaggedAsShowCol.Contains(CType(ExpandedWorksheet.Cells(1, Cell.Column).Value, Integer)) Then
            For Each Cell2 As IRange In ExpandedWorksheet.Cells(10, Cell.Column).MergeArea.EntireColumn.Columns
                If Not Cell2.Hidden OrElse FlaggedAsCollapsedCol.Contains(CType(ExpandedWorksheet.Cells(1, Cell2.Column).Value, Integer)) Then
                    CurrentCol = Cell2.Column
                    Exit For
                End If
            Next
        End If
        Dim ColumnNumericId As Integer = CInt(ExpandedWorksheet.Cells(1, CurrentCol).Value)

        ' This toggles the ID: a collapsed column expands and an expanded one collapses.
        If FlaggedAsCollapsedCol.Contains(ColumnNumericId) Then
            FlaggedAsCollapsedCol.Remove(ColumnNumericId)
        Else
            FlaggedAsCollapsedCol.Add(ColumnNumericId)
        End If

        ' Set the BoQCollapsedCols information in the project and in the register
        Dim tmpString As String = ""
        For Each i As Integer In FlaggedAsCollapsedCol
            tmpString &= CStr(i) & ","
        Next
        tmpString = tmpString.TrimEnd(","c)
        frmEstimate.BoQCollapsedCols = tmpString
        ' The new list is kept both on the form and in the estimate.
        estimate.SetInformation("BoQCollapsedCols", 0R, tmpString, True, False)


        ' Masquer/Afficher les colonnes
        frmEstimate.UnprotectBOQ()
        HideColumnsBasedOnProfileAndSettings()

        frmEstimate.ProtectBOQ()
    End Sub

    Friend Sub HideCoCColumns()
        frmEstimate.UnprotectBOQ()

        ' On masque toutes les colonnes que l'utilisateur ne pourra pas déplacer/supprimer
        CondensedWorksheet.Cells(0, 9, 0, 17).EntireColumn.Hidden = True

        ' Each Expanded column mapped to Condensed 9 to 17 is hidden. Its row-6 flag changes "V"
        ' to "H", and the check prevents a duplicate "H".
        For Column As Integer = 26 To MaxCol
            If CondensedRefs.ContainsKey(Column) Then
                If CondensedRefs(Column) >= 9 AndAlso CondensedRefs(Column) <= 17 Then
                    ExpandedWorksheet.Cells(0, Column).EntireColumn.Hidden = True
                    If Not ExpandedWorksheet.Cells(6, Column).Text.Contains("H") Then ExpandedWorksheet.Cells(6, Column).Value = ExpandedWorksheet.Cells(6, Column).Text.Replace("V", "") & "H"
                End If
            End If
        Next Column

        frmEstimate.ProtectBOQ()
    End Sub

    Friend Sub UnhideCoCColumns()

        ' On restaure toutes les colonnes que l'utilisateur ne pourra pas déplacer/supprimer
        frmEstimate.UnprotectBOQ()
        ' The range is 9 to 17, matching the columns hidden by HideCoCColumns, together with
        ' the Expanded columns mapped to them.
        CondensedWorksheet.Cells(0, 9, 0, 17).EntireColumn.Hidden = False

        For Column As Integer = 26 To MaxCol
            If CondensedRefs.ContainsKey(Column) Then
                If CondensedRefs(Column) >= 9 AndAlso CondensedRefs(Column) <= 17 Then
                    ExpandedWorksheet.Cells(0, Column).EntireColumn.Hidden = False
                    If Not ExpandedWorksheet.Cells(6, Column).Text.Contains("V") Then ExpandedWorksheet.Cells(6, Column).Value = ExpandedWorksheet.Cells(6, Column).Text.Replace("H", "") & "V"
                End If
            End If
        Next Column

        ' The Condensed column 14 header and each Expanded header mapped to column 14 are
        ' rewritten to the BoQXLS_ResultingFactor name.
        CondensedWorksheet.Cells(0, 14).Formula = "=BoQXLS_ResultingFactor"
        For Each K As Integer In CondensedRefs.Keys
            If CondensedRefs(K) = 14 Then
                ExpandedWorksheet.Cells(10, K).Formula = "=BoQXLS_ResultingFactor"
            End If
        Next
        frmEstimate.ProtectBOQ()

    End Sub

    ' LE ... Check Existence of Column/////////////
    Friend Function ColumnIsFound(ByVal Columnid As String, ByRef BMTInfo As String) As Boolean
        ' Only the column ID is checked. BMTInfo receives the row-9 breakdown value, or "" when
        ' nothing is found.
        Dim Column As Integer = FindColumn(ExpandedWorksheet, Columnid, "", "", False, True)
        If Column = -1 Then
            BMTInfo = ""
            Return False
        End If
        BMTInfo = ExpandedWorksheet.Cells(9, Column).Text
        Return True
    End Function

    Private Sub ConformCondensedHeaderToExpandedHeader()
        Try
            '1. Copy and look expand (merged cells)
            frmEstimate.UnprotectBOQ()
            ' Will cause flicking !
            wbView.BeginUpdate()
            ' Clear merged cells in condensed
            Dim Column As Integer
            For Column = 0 To 16
                Dim mergedArea As IRange = CondensedWorksheet.Cells(0, Column).MergeArea
                Dim firstCol As Integer = mergedArea.Column
                Dim lastCol As Integer = firstCol + mergedArea.ColumnCount - 1
                Dim firstRow As Integer = mergedArea.Row
                Dim lastRow As Integer = firstRow + mergedArea.RowCount - 1
                ' A horizontal merge is undone and FillRight copies the first cell across. This
                ' way every column carries the header text that the run comparison below relies
                ' on.
                If lastCol > firstCol Then
                    LorsaTro.Common.CommonUtility.SafeUnMergeRange(CondensedWorksheet.Cells(0, Column).MergeArea)

                    ' Fills cells if an error happened in a previous version (cf. IT - anomalie 787)
                    CondensedWorksheet.Cells(0, firstCol, 0, lastCol).FillRight()
                End If
                ' MergeArea is read again because the horizontal unmerge above may have changed
                ' it.
                If lastRow > firstRow Then
                    LorsaTro.Common.CommonUtility.SafeUnMergeRange(CondensedWorksheet.Cells(0, Column).MergeArea)
                End If
                CondensedWorksheet.Cells(0, Column).Borders.LineStyle = LineStyle.None
                CondensedWorksheet.Cells(0, Column).Borders.LineStyle = LineStyle.None
            Next

            ' Copied header not merged cells 
            For Each Column In CondensedRefs.Keys
                Dim Col As Integer = CondensedRefs(Column)
                ' MergeArea(0, 0) takes the top-left cell of the merged Expanded header (row 10),
                ' so every mapped sub-column gets the group name. Expanded row 11 feeds Condensed
                ' row 1.
                CondensedWorksheet.Cells(0, Col).Formula = ExpandedWorksheet.Cells(10, Column).MergeArea(0, 0).Formula
                CondensedWorksheet.Cells(1, Col).Formula = ExpandedWorksheet.Cells(11, Column).Formula
                'Total: In this release, Field Name is frozen and no total column available in condensed 
            Next
            ' Get in memory merged cells from Condensed BoQ 
            Dim PreviousVal As String = ""
            Dim MergeBeginIdx As Integer = 0
            For Column = 0 To 16
                ' Adjacent equal texts are merged as a growing run. For example, columns 3, 4 and
                ' 5 with the same text merge 3-4 and then 3-5. PreviousVal starts as "", so
                ' leading empty header cells from column 0 also merge together.
                If CondensedWorksheet.Cells(0, Column).Text = PreviousVal Then

                Else
                    PreviousVal = CondensedWorksheet.Cells(0, Column).Text
                    MergeBeginIdx = Column
                End If
                If Column > MergeBeginIdx Then
                    LorsaTro.Common.CommonUtility.SafeMergeRange(CondensedWorksheet.Cells(0, MergeBeginIdx, 0, Column))
                    CondensedWorksheet.Cells(0, MergeBeginIdx, 0, Column).Borders.LineStyle = LineStyle.None
                End If
            Next

            ' Process not merged cells
            Dim iCol As Integer = 0
            ' A single-column header with an empty row 1 is merged over rows 0 and 1. A group
            ' keeps row 1 separate if any of its columns has a sub-header.
            While iCol <= 16
                Dim mc As IRange = CondensedWorksheet.Cells(0, iCol).MergeArea
                If mc.ColumnCount = 1 Then
                    If CondensedWorksheet.Cells(1, iCol).Text = "" Then
                        LorsaTro.Common.CommonUtility.SafeMergeRange(CondensedWorksheet.Cells(0, iCol, 1, iCol))
                        CondensedWorksheet.Cells(0, iCol, 1, iCol).Borders.LineStyle = LineStyle.None
                    End If
                Else
                    'We are in a merged cell
                    'Verify if is the first (normal) The second (specific total are merged)
                    If iCol = mc.Column Then
                        'First item, is there a total value?
                        Dim HasTotal As Boolean = False
                        For index As Integer = iCol To iCol + mc.ColumnCount - 1 Step 1
                            If CondensedWorksheet.Cells(1, index).Text <> "" Then
                                HasTotal = True
                                Exit For
                            End If
                        Next
                        If Not HasTotal Then
                            ' Field with no total, so merge headers r0 c2
                            LorsaTro.Common.CommonUtility.SafeMergeRange(CondensedWorksheet.Cells(0, iCol, 1, iCol + CondensedWorksheet.Cells(0, iCol).MergeArea.ColumnCount - 1))
                            CondensedWorksheet.Cells(0, iCol, 1, iCol + CondensedWorksheet.Cells(0, iCol).MergeArea.ColumnCount - 1).Borders.LineStyle = LineStyle.None
                        End If
                        'for the rest of the merged area the job is done
                        iCol += CondensedWorksheet.Cells(0, iCol).MergeArea.ColumnCount - 1
                    End If
                End If
                iCol += 1
            End While
        Catch ex As Exception
        Finally
            ' Exceptions are caught without action. The update still ends and the BoQ is protected
            ' again.
            wbView.EndUpdate()
            frmEstimate.ProtectBOQ()
        End Try
    End Sub

    Private Sub ApplyConditionalFormatting(Optional ByVal waitingBar As INotifyProgress = Nothing)

        Try
            ' We initialize the process of loading the Expanded Minutes and applying conditional formatting
            If waitingBar IsNot Nothing Then
                waitingBar.StartProcess(My.Resources.ApplyingConditionalFormatting, 100, True, False, 5000)
            End If

            ' We reset the name listing the global variables found in conditional formatting formulas
            GlobalVarsUsedInConditionalFormatting = ""
            ' The temp workbook is also re-initialized to be totally sure all column formattings are actually up-to-date with the current data
            tmpConditionalWorkbook = Nothing
            ' The temp workbook was reset above, so the first column rebuilds it from the current
            ' Expanded formats.
            For i As Integer = 26 To MaxCol
                ' Conditional Format updates
                ApplyConditionalFormattingToColumn(i)
            Next


            ' This holds the concatenated text of condition formulas, so variable names are found
            ' by substring.
            If GlobalVarsUsedInConditionalFormatting <> "" Then
                ' We reload the global variables values in workbook to be sure the conditional formatting that references
                ' global variables will not be broken
                Dim lGlobalVarsInProject As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = estimate.GetGlobalVariables(-1)

                ' Global variables should not be taken into account during conversion to Excel reference: we add names to the workbook to avoid breaking formula
                For Each varName As String In lGlobalVarsInProject.Keys
                    If GlobalVarsUsedInConditionalFormatting.ToUpper().Contains(varName.ToUpper()) Then
                        ExpandedWorksheet.Workbook.Names.Add(varName, "=N/A()")
                    End If
                Next
                estimate.FillWorkBookWithGlobalVariables(ExpandedWorksheet.Workbook)
            End If

        Finally
            If waitingBar IsNot Nothing Then
                waitingBar.StopAllProcesses()
            End If

        End Try
    End Sub

    Private Sub ApplyConditionalFormattingToColumn(ByVal column As Integer)
        ApplyConditionalFormatting(column, -1)
    End Sub
    ''' <summary>
    ''' The temp workbook is not reset here, so the formats already copied into it are reused.
    ''' </summary>
    Private Sub ApplyConditionalFormattingToRow(ByVal row As Integer)
        For i As Integer = 26 To MaxCol
            ApplyConditionalFormatting(i, row)
        Next
    End Sub


    ''' <summary>
    ''' Apply conditional formatting to expanded BoQ's column  
    ''' </summary>
    ''' <param name="column"></param>
    ''' <remarks></remarks>
    Private Sub ApplyConditionalFormatting(ByVal column As Integer, row As Integer)
        Dim fieldMnemo As String = GetColumnMnemonicForFormulasInExpanded(column)
        Dim condFmtFormula As String = Nothing
        Dim fieldId As Integer = GetColumnNumericIdInExpanded(column)
        Dim fieldInfo As WbsField = WbsFieldsRepository.GetField(fieldId)

        If fieldInfo IsNot Nothing Then
            condFmtFormula = fieldInfo.ConditionalFormula
        End If

        'On initialise le tmpConditionalWorkbook avec les formatages conditionnels 1 seule fois
        If tmpConditionalWorkbook Is Nothing Then
            ' Initialize the the temporary workbook
            tmpConditionalWorkbook = SpreadsheetGear.Factory.GetWorkbook(System.Globalization.CultureInfo.InvariantCulture)
            ' The temp workbook uses the invariant culture. Expanded row 13's formats are copied
            ' into row 0 to serve as the template for every column.
            Dim destRange As SpreadsheetGear.IRange = tmpConditionalWorkbook.Worksheets(0).Cells(0, 0, 0, ExpandedWorksheet.Cells.ColumnCount - 1)
            ' Copy the general formatting and protection values from the existing Expanded BoQ
            ExpandedWorksheet.Cells(13, 0, 13, 0).EntireRow.Copy(destRange.EntireRow, PasteType.Formats, PasteOperation.None, False, False)
        End If

        Dim tmpSheet As IWorksheet = tmpConditionalWorkbook.Worksheets(0)
        Dim tmpColumn As Integer = column
        Dim tmpConditions As IFormatConditions = tmpSheet.Cells(0, tmpColumn).FormatConditions
        ' The temp column has the same index as the Expanded column. Its old conditions are
        ' cleared so they do not accumulate across calls.
        tmpConditions.Delete()
        Dim formulasList As IList(Of String) = New List(Of String)()

        If Not String.IsNullOrEmpty(condFmtFormula) Then
            Dim separator As String() = New String() {"|$|"}
            ' Conditions are separated by "|$|" and their parts by "|~|". Part 0 is the formula;
            ' 1-4 are bold, italic, underline and strikethrough; 5, 6 and 7 are ARGB font,
            ' interior and pattern colors; 8, 9 and 10 are the matching color indexes; 11 is the
            ' pattern; 12 is an optional extra formula. "-3", or "" for the ARGB colors, leaves
            ' that setting untouched.
            Dim conditions As String() = condFmtFormula.Split(separator, StringSplitOptions.None)
            separator(0) = "|~|"
            For Each condition As String In conditions
                Dim condParts As String() = condition.Split(separator, StringSplitOptions.None)
                Dim condFormula As String = condParts(0)
                ' The formula is converted against row 0, where the template cell lives in the
                ' temp sheet.
                condFormula = ConvertFieldFormulaToExcelFormula(condFormula, 0, fieldMnemo)
                Dim lCondFormat As IFormatCondition
                If condFormula.ToUpper().Contains("GLV_") OrElse condFormula.ToUpper().Contains("SYS_") OrElse condFormula.ToUpper().Contains("PMP_") OrElse condFormula.ToUpper().Contains("MGT_") Then
                    GlobalVarsUsedInConditionalFormatting &= condFormula
                End If
                lCondFormat = Nothing
                Try
                    lCondFormat = tmpConditions.Add(FormatConditionType.Expression, FormatConditionOperator.Equal, condFormula, Nothing)
                Catch ex As Exception
                    MdlCommonQDV.MsgBox(String.Format(My.Resources.InvalidConditionalFormatWbs, condParts(0), fieldMnemo), MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    ' An invalid condition shows a warning and stops the whole column, so nothing
                    ' is copied to the Expanded sheet.
                    Return
                End Try

                ' A condition with fewer than 12 parts is added with no format overrides.
                If condParts.Count() >= 12 Then
                    If condParts(1) <> "-3" Then
                        lCondFormat.Font.Bold = CBool(CInt(condParts(1)))
                    End If
                    If condParts(2) <> "-3" Then
                        lCondFormat.Font.Italic = CBool(CInt(condParts(2)))
                    End If
                    If condParts(3) <> "-3" Then
                        lCondFormat.Font.Underline = CType(CInt(condParts(3)), UnderlineStyle)
                    End If
                    If condParts(4) <> "-3" Then
                        lCondFormat.Font.Strikethrough = CBool(CInt(condParts(4)))
                    End If
                    If condParts(5) <> "" Then
                        lCondFormat.Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(System.Drawing.Color.FromArgb(CInt(condParts(5))))
                    Else
                        ' An empty font color falls back to the font color of Expanded row 13,
                        ' column 0.
                        lCondFormat.Font.Color = ExpandedWorksheet.Cells(13, 0).Font.Color
                    End If
                    If condParts(7) <> "" Then
                        Dim patternColor As SpreadsheetGear.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(System.Drawing.Color.FromArgb(CInt(condParts(7))))
                        lCondFormat.Interior.PatternColor = patternColor
                    End If
                    If condParts(8) <> "-3" Then
                        lCondFormat.Font.ColorIndex = CInt(condParts(8))
                    End If
                    If condParts(10) <> "-3" Then
                        lCondFormat.Interior.PatternColorIndex = CInt(condParts(10))
                    ElseIf condParts(7) = "" Then
                        ' This is applied only when neither a pattern color index nor an ARGB
                        ' pattern color is given.
                        lCondFormat.Interior.PatternColorIndex = -2
                    End If
                    If condParts(11) <> "-3" Then
                        lCondFormat.Interior.Pattern = CType(CInt(condParts(11)), Pattern)
                    End If
                    ' The interior color is set after the pattern settings, and ColorIndex (part
                    ' 9) after Color (part 6). When both are given, the later assignment is the
                    ' one that remains. The same holds for font ColorIndex (part 8) after
                    ' Font.Color (part 5).
                    If condParts(6) <> "" Then
                        Dim interiorColor As SpreadsheetGear.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(System.Drawing.Color.FromArgb(CInt(condParts(6))))
                        lCondFormat.Interior.Color = interiorColor
                    End If
                    If condParts(9) <> "-3" Then
                        lCondFormat.Interior.ColorIndex = CInt(condParts(9))
                    End If
                End If
                ' formulasList keeps one entry per condition, in the same order, with "" when part
                ' 12 is absent.
                If condParts.Count() > 12 Then
                    formulasList.Add(condParts(12))
                Else
                    formulasList.Add("")
                End If
            Next
        End If

        Dim sourceRange As IRange = ExpandedWorksheet.Cells(0, tmpColumn).EntireColumn
        ' A row of -1 means the whole column; otherwise only that row's cell is formatted.
        If row >= 0 Then
            sourceRange = ExpandedWorksheet.Cells(row, tmpColumn)
        End If
        sourceRange = GetValidRange(ValidRangeType.AllExceptFreeArea, sourceRange)
        ' Cells returned by GetSpecialCellsInExpanded for the column are excluded from the copied
        ' formatting.
        Dim sourceEditSpecialRange As IRange = GetSpecialCellsInExpanded(ExpandedWorksheet.Cells(0, tmpColumn).EntireColumn)
        If sourceEditSpecialRange IsNot Nothing Then
            sourceRange = sourceRange.Subtract(sourceEditSpecialRange)
        End If
        CopyConditionalFormat(tmpConditionalWorkbook.ActiveWorksheet.Cells(0, tmpColumn), sourceRange, formulasList)
    End Sub

End Class
End Namespace
