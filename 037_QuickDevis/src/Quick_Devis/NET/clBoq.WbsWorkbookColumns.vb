' Keeps the WBS field columns of the expanded worksheet in step with the field repository. The
' refresh rebuilds the field area from column 26 onward. It clears field data, moves existing
' columns into repository order, inserts missing ones, drops leftovers on the right, then fills
' each column and rebuilds column tables and headers. InsertWbsColumn adds one field column at its
' configured position. It fills the column by field kind, registers workbook names for special and
' progress fields, and adjusts locking and borders.
Imports Ixdaza.CommonApi

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands

    ''' <summary>
    ''' Works in two passes over the same ordered field list. The first pass arranges the physical
    ''' columns and the second fills and formats them. iDBMaxCol is reset between the passes so both
    ''' walk the same positions.
    ''' </summary>
    Private Sub RefreshWbsWorkbookColumnsFromDB()
        'Ajoute a la find'un bordereau les colonnes qui sont dans le DB mais pas dans le XLS
        'Cette sub ne fait rien sur le CondensedWorksheet : les lignes sont collées si on actualise le bordereau

        Dim protectedCD As Boolean = CondensedWorksheet.ProtectContents
        Dim protectedEX As Boolean = ExpandedWorksheet.ProtectContents

        Dim NewSheet As SpreadsheetGear.IWorksheet = Nothing
        Try
            CondensedWorksheet.Unprotect("")
            ExpandedWorksheet.Unprotect("")
            FillColumnTables()

            ExpandedWorksheet.Unprotect("")

            UnMergeHeader()

            'Ajout des colonnes restantes
            WbsFieldsRepository.Reload()
            ' Positions are adapted before GetAllFields, so the OrderBy below sorts on the adapted
            ' ColumnPosition values.
            WbsFieldsRepository.AdaptFieldsPositions(-1)

            ' Breakdown fields that are masters for sub-breakdowns get no column here and are left
            ' out; every other field is kept. Sorting on ColumnPosition fixes the left-to-right
            ' order that both loops below follow.
            Dim oAllFields = WbsFieldsRepository.GetAllFields().Where(Function(fld) fld.Kind <> WbsFieldKind.BreakdownField OrElse fld.BreakdownInfo.Kind <> WbsBreakdownFieldKind.MasterFieldForSubBreakdowns).ToList().OrderBy(Function(fld) fld.Formatting.ColumnPosition)

            ' Columns 0 to 25 hold the fixed part of the sheet, so field columns start at 26.
            Dim iDBMaxCol As Integer = 26   'Position initiale !!

            'On supprime les colonnes qui sont dans le fichier XLS mais qui ne sont pas dans la DB
            Dim NewRange As SpreadsheetGear.IRange = ExpandedWorksheet.Range(0, iDBMaxCol + 1, 0, 1000).EntireColumn
            ' The area to clear is the used range minus rows 0 to 14 and minus columns 0 to 25.
            ' Only field data below the header rows is wiped, and the field IDs written in row 1
            ' by the insert branch survive.
            NewRange = ExpandedWorksheet.UsedRange.Subtract(ExpandedWorksheet.Range(0, 0, 14, 0).EntireRow)
            NewRange = NewRange.Subtract(ExpandedWorksheet.Range(0, 0, 0, 25).EntireColumn)
            ' When GetFreeArea returns a range, that area is also kept out of the clear. When it
            ' returns Nothing, the clear covers all the remaining area.
            Dim OldRange As SpreadsheetGear.IRange = GetFreeArea()
            If Not OldRange Is Nothing Then
                NewRange = NewRange.Subtract(OldRange)
            End If
            NewRange.Clear()

            For Each fld In oAllFields
                ' A negative result means the field has no column yet, so it goes to the insert
                ' branch.
                Dim iID As Int32 = GetColumnForFieldInExpanded(fld.NumericID, True)   'attention à la colonne 0

                If iID >= 0 Then
                    'on a une colonne existante
                    Dim numCols As Integer = QDAPI.WbsFieldsRepository.GetBreakdownFieldSubColumnsCount(ExpandedWorksheet, iID)
                    ' A field with no sub-columns still takes one column, so the running position
                    ' always advances by at least one.
                    If numCols = 0 Then
                        numCols = 1
                    End If
                    ' A block already at the running position stays where it is; any other block
                    ' is moved there.
                    If iID <> iDBMaxCol Then
                        Dim oRangeCur As SpreadsheetGear.IRange = ExpandedWorksheet.Range(0, iID, 0, iID + numCols - 1).EntireColumn
                        Dim oRangeNew As SpreadsheetGear.IRange = ExpandedWorksheet.Range(0, iDBMaxCol, 0, iDBMaxCol + numCols - 1).EntireColumn
                        ' Inserting numCols blank columns at iDBMaxCol pushes everything from
                        ' there rightward by numCols, which is why the old block is then taken at
                        ' Offset(0, numCols). Example: a field at column 30 with 2 sub-columns and
                        ' iDBMaxCol at 26. Columns 26-27 are inserted and the field shifts to
                        ' 32-33. It is copied into 26-27, then 32-33 are deleted and iDBMaxCol
                        ' becomes 28.
                        oRangeNew.Insert(SpreadsheetGear.InsertShiftDirection.Down)
                        Dim oDestRange As SpreadsheetGear.IRange = oRangeCur.Offset(0, numCols)

                        ' PasteType.All carries the whole content and formatting of the block into
                        ' the inserted columns.
                        oDestRange.Copy(oRangeNew, SpreadsheetGear.PasteType.All, SpreadsheetGear.PasteOperation.None, False, False)
                        ' Deleting the source block closes the gap, so the columns to its right
                        ' return to their previous positions.
                        oDestRange.Delete()
                    End If
                    iDBMaxCol += numCols
                Else
                    'on ajoute la colonne
                    Dim RangeToInsert As SpreadsheetGear.IRange = ExpandedWorksheet.Range(0, iDBMaxCol, 0, iDBMaxCol).EntireColumn
                    RangeToInsert.Select()
                    ExpandedWorksheet.Unprotect("")
                    RangeToInsert.Insert(SpreadsheetGear.InsertShiftDirection.Down)
                    ExpandedWorksheet.Cells(1, iDBMaxCol).Value = fld.NumericID
                    MaxCol += 1
                    iDBMaxCol += 1
                End If

            Next

            ' No field in the loop claimed any column from iDBMaxCol through 1000, so those
            ' columns are dropped. This is where columns present in the sheet but absent from the
            ' repository disappear.
            ExpandedWorksheet.Range(0, iDBMaxCol, 0, 1000).EntireColumn.Delete()

            ' The second pass restarts at 26 and visits the fields in the same order. Each kind
            ' takes one column except breakdown fields, whose update call returns how many columns
            ' they use.
            iDBMaxCol = 26

            For Each fld In oAllFields
                Select Case fld.Kind
                    Case WbsFieldKind.UserField, WbsFieldKind.SpecialField
                        UpdateFreeOrSpecialFieldColumnInExpanded(fld, Nothing, iDBMaxCol, False, False)
                        iDBMaxCol += 1
                    Case WbsFieldKind.NativeBreakdownField
                        UpdateNativeFieldColumnInExpanded(fld, Nothing, iDBMaxCol, False)
                        iDBMaxCol += 1
                    Case WbsFieldKind.ProgressField
                        UpdateProgressFieldColumnInExpanded(fld, Nothing, iDBMaxCol, False)
                        iDBMaxCol += 1
                    Case WbsFieldKind.BreakdownField
                        ' A breakdown field may span several sub-columns, so the position advances
                        ' by the returned count rather than by one.
                        iDBMaxCol += UpdateBreakdownFieldColumnInExpanded(fld, Nothing, iDBMaxCol, False, False)
                End Select
            Next

            'Localisation des colonnes
            FillColumnTables()

            'ajout des Header qui manquent
            ' tous les headers doivent être présents car la deuxième ligne est du texte pur sauf peut être dans le cas des champs PC.
            ' il faut d'abord déprotéger les feuilles
            Call FillColumnHeaders()
        Finally
            ' Protection is restored with the same empty password used to unprotect. A sheet that
            ' was unprotected at the start is left unprotected.
            If protectedCD Then
                CondensedWorksheet.Protect("")
            Else
                CondensedWorksheet.Unprotect("")
            End If
            If protectedEX Then
                ExpandedWorksheet.Protect("")
            Else
                ExpandedWorksheet.Unprotect("")
            End If
            If Not NewSheet Is Nothing Then
                NewSheet.Delete()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Returns the number of columns inserted. That is 0 when nothing is added, 1 for single-column
    ''' kinds, or the count returned for a breakdown field.
    ''' </summary>
    Private Function InsertWbsColumn(ByVal field As QDAPI.WbsField) As Int32
        ' A field that already has a column in the expanded sheet is not inserted a second time.
        If GetColumnForFieldInExpanded(field.NumericID, field, True) >= 0 Then
            Return 0
        End If

        ' A master field for sub-breakdowns gets a column only when its master breakdown is set to
        ' show multiple fields.
        If field.Kind = WbsFieldKind.BreakdownField AndAlso field.BreakdownInfo.Kind = WbsBreakdownFieldKind.MasterFieldForSubBreakdowns Then
            If Not field.BreakdownInfo.GetMasterField().BreakdownInfo.MasterBreakdown.ShowMultipleFields Then
                'The field cannot be added in the estimate
                Return 0
            End If
        End If

        ' MaxCol at 255 or more is the cap; no column is added past it.
        If MaxCol >= 255 Then
            Return 0
        End If

        ' A position left of 26 or right of MaxCol is replaced by MaxCol, which appends the column
        ' at the right end. The new value is written back into the field's Formatting. Example:
        ' with MaxCol at 40, position 10 becomes 40 and position 30 is kept.
        If field.Formatting.ColumnPosition < 26 Or field.Formatting.ColumnPosition > MaxCol Then
            field.Formatting.ColumnPosition = MaxCol
        End If

        Dim iCol = field.Formatting.ColumnPosition

        Dim NewRange As SpreadsheetGear.IRange = ExpandedWorksheet.Range(0, iCol, 0, iCol).EntireColumn
        ' Unprotecting and unmerging the header come before the insert, the same order the refresh
        ' uses.
        frmEstimate.UnprotectBOQ()
        NewRange.Select()
        UnMergeHeader()

        NewRange.Insert(SpreadsheetGear.InsertShiftDirection.Down)

        ' Every kind defaults to one column; only a breakdown field overrides this with its
        ' returned sub-column count.
        Dim numColsAdded As Integer = 1
        Select Case field.Kind
            Case WbsFieldKind.UserField, WbsFieldKind.SpecialField
                UpdateFreeOrSpecialFieldColumnInExpanded(field, Nothing, iCol, False, True)
            Case WbsFieldKind.NativeBreakdownField
                UpdateNativeFieldColumnInExpanded(field, Nothing, iCol, False)
            Case WbsFieldKind.ProgressField
                UpdateProgressFieldColumnInExpanded(field, Nothing, iCol, False)
            Case WbsFieldKind.BreakdownField
                numColsAdded = UpdateBreakdownFieldColumnInExpanded(field, Nothing, iCol, False, True)
        End Select

        Call AdaptRibbon()

        ' Column tables and headers are rebuilt after the insert, so the per-mnemonic calls below
        ' work on the shifted layout.
        FillColumnTables()
        FillColumnHeaders()

        'ajout d'un nom de cellule
        Select Case field.Kind
            ' Each special field registers a workbook name whose value is a quoted string constant
            ' taken from the resources. Each of the four top-down fields also registers the shared
            ' BoQXLS_TopDown name.
            Case WbsFieldKind.SpecialField
                Select Case field.Mnemonic
                    Case "_TopDownHours"
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_TopDownHours", "=""" & My.Resources.Resources.BoQXLS_TopDownHours & """")
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_TopDown", "=""" & My.Resources.Resources.BoQXLS_TopDown & """")
                    Case "_TopDownCostOfLabor"
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_TopDownCostOfLabor", "=""" & My.Resources.Resources.BoQXLS_TopDownCostOfLabor & """")
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_TopDown", "=""" & My.Resources.Resources.BoQXLS_TopDown & """")
                    Case "_TopDownCostOfNonLabor"
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_TopDownCostOfNonLabor", "=""" & My.Resources.Resources.BoQXLS_TopDownCostOfNonLabor & """")
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_TopDown", "=""" & My.Resources.Resources.BoQXLS_TopDown & """")
                    Case "_TopDownTotalCost"
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_TopDownTotalCost", "=""" & My.Resources.Resources.BoQXLS_TopDownTotalCost & """")
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_TopDown", "=""" & My.Resources.Resources.BoQXLS_TopDown & """")
                    Case "_Owner"
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_Owner", "=""" & My.Resources.Resources.BoQXLS_Owner & """")
                    Case "_MergeId"
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_MergeID", "=""" & My.Resources.Resources.BoQXLS_MergeID & """")
                    Case "_MergingDate"
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_MergingDate", "=""" & My.Resources.Resources.BoQXLS_MergingDate & """")
                    Case "_MergingVersion"
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_MergingVersion", "=""" & My.Resources.Resources.BoQXLS_MergingVersion & """")
                    Case "_SourceFile"
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_SourceFile", "=""" & My.Resources.Resources.BoQXLS_SourceFile & """")
                    Case "_Document"
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_Document", "=""" & My.Resources.Resources.BoQXLS_Document & """")
                    Case "_Workbook"
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_Workbook", "=""" & My.Resources.Resources.BoQXLS_Workbook & """")
                    Case "_HasWBSVariables"
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_HasWBSVariables", "=""" & My.Resources.Resources.BoQXLS_HasWBSVariables & """")
                    Case "_VariablesWorkbook"
                        ExpandedWorksheet.Workbook.Names.Add("BoQXLS_VariablesWorkbook", "=""" & My.Resources.Resources.BoQXLS_VariablesWorkbook & """")
                End Select
            Case WbsFieldKind.ProgressField
                ' A ProgressStatement of 1 registers the Estimate label; any other value registers
                ' the Progress label.
                If field.ProgressStatement = 1 Then
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_Estimate", "=""" & My.Resources.Resources.BoQXLS_Estimate & """")
                Else
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_Progress", "=""" & My.Resources.Resources.BoQXLS_Progress & """")
                End If
        End Select

        Dim oRow As RowInfo

        ' Only user, special and progress fields get the setup below. Native and ordinary
        ' breakdown columns keep what their update call produced.
        Select Case field.Kind
            Case WbsFieldKind.UserField, WbsFieldKind.SpecialField, WbsFieldKind.ProgressField

                Select Case field.Mnemonic
                    Case "_TopDownHours", "_TopDownCostOfLabor", "_TopDownCostOfNonLabor", "_TopDownTotalCost"
                        'ce champ ne doit pas être verrouillable
                    Case "_Owner"
                        'Le mnemo identifie de facon sure ce champ natif
                        estimate.AdaptOwnerAndGuidInExpanded("")
                        UnlockEditableFieldsForColumn(ColumnOwner)
                    Case "_MergeId"
                        estimate.AdaptOwnerAndGuidInExpanded("")
                    Case "_MergingDate"
                        AdaptMergingDateInExpanded("")
                    Case "_MergingVersion"
                        AdaptMergingVersionInExpanded("")
                    Case "_SourceFile"
                        AdaptSourceFileInExpanded("")
                    Case "_HasWBSVariables"
                        AdaptHasWBSVariablesInExpanded("")
                    Case "_VariablesWorkbook"
                        AdaptHasVariablesWorkbookInExpanded("")
                    Case "_Document"
                        AdaptDocumentInExpanded("")
                    Case "_Workbook"
                        AdaptWorkbookInExpanded("")
                    Case "TaskInGantt",
                         "Gantt_Duration",
                         "Gantt_StartDate", "Gantt_EndDate"
                        ' The four Gantt fields are all filled through one call keyed by the
                        ' field's ConstructedID.
                        Call AdaptWBSColumnInExpanded("", field.ConstructedID)
                        If field.Mnemonic = "TaskInGantt" Then
                            'seul le champs TaskInGantt doit être lockable de cette serie
                            Call UnlockEditableFieldsForColumn(iCol)
                        End If

                    Case Else   'C'est un champ libre ou spécial
                        Dim sCwType As String = ""
                        'La valeur retournée de modifie pas sCwType si le champ est un champ libre, sinon elle contient le libellé du champ spécial trouvé
                        MelneRia.frmSpecialColumn.GetSpecialColumnType(field.ConstructedID, sCwType)
                        ' An empty sCwType means a free field, which gets no language unlock.
                        If sCwType <> "" Then
                            'l'ID contient un type de champ reconnu qui doit être lockable
                            Call UnlockLanguageFieldsForColumn(iCol)
                        End If
                End Select

                'We need to remove the "formula" style set by FreeField, SpecialField and Progress Field
                ExpandedWorksheet.Cells(0, iCol, 0, iCol).EntireColumn.AutoFit()
                ' Left and right borders of the new column are removed in two row bands. The first
                ' runs from the first expanded row to the last normal row, and the second from the
                ' option header row to the last expanded row.
                oRow = GetRowsInfo()
                ExpandedWorksheet.Cells(oRow.FirstRowInExpanded, iCol, oRow.LastNormalRow, iCol).Borders(SpreadsheetGear.BordersIndex.EdgeLeft).LineStyle = SpreadsheetGear.LineStyle.None
                ExpandedWorksheet.Cells(oRow.FirstRowInExpanded, iCol, oRow.LastNormalRow, iCol).Borders(SpreadsheetGear.BordersIndex.EdgeRight).LineStyle = SpreadsheetGear.LineStyle.None

                ExpandedWorksheet.Cells(oRow.OptionHeaderRow, iCol, oRow.LastRowInExpanded, iCol).Borders(SpreadsheetGear.BordersIndex.EdgeLeft).LineStyle = SpreadsheetGear.LineStyle.None
                ExpandedWorksheet.Cells(oRow.OptionHeaderRow, iCol, oRow.LastRowInExpanded, iCol).Borders(SpreadsheetGear.BordersIndex.EdgeRight).LineStyle = SpreadsheetGear.LineStyle.None
        End Select

        Return numColsAdded
    End Function


End Class
End Namespace
