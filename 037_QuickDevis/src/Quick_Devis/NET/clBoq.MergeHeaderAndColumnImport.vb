' Rebuilds the merged two-row column header of the expanded bill-of-quantities sheet, with its
' drawn collapse buttons, and copies every value of one visible column into another editable
' column. The header rebuild runs inside an unprotect/protect pair and a BeginUpdate/EndUpdate
' pair on the workbook view. It clears the old "Outline" shapes, merges row 10 horizontally and
' rows 10–11 vertically, then draws buttons and hides columns for each merged group. The copy
' takes the single selected column, offers the user the other eligible visible columns by their
' header text, and checks the edit contexts of both columns. It then gathers the values of both
' from the estimate and applies the copy inside one undo transaction. Both methods treat worksheet
' columns from 26 upward as field columns, read the numeric field id from row 1 and the header
' text from rows 10 and 11.
Imports SpreadsheetGear
Imports SpreadsheetGear.Data
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear.Drawing
Imports System.Drawing.Drawing2D
Imports QDAPI.Common
Imports QDAPI
Imports Ixdaza.CommonApi
Imports MelneRia
Imports LorsaTro.Common
Imports LorsaTro.Data

Namespace Quick_Devis.NET


    Partial Public Class clBoq
        Implements ISpecialCommands






        '==========================================================================================

#Region "Header"

        ''' <summary>
        ''' Rebuilds the header of ExpandedWorksheet from column 26 to MaxCol in three passes that
        ''' must run in this order: horizontal merges of row 10, then vertical merges into row 11
        ''' that read the MergeArea set by the first pass, then collapse buttons that read both. It
        ''' also refills CollapsedColumns and may hide columns, so it changes what later code sees
        ''' as visible.
        ''' </summary>
        Private Sub MergeHeader()
            Dim ReadyColumns As List(Of Integer)
            Dim i As Integer
            Dim full As String
            Dim first As Integer
            Dim j As Integer
            Dim AllowCollapsed As List(Of Integer)
            Dim ShowColumnsWhenCollapsed As List(Of Integer)
            Dim merged As Boolean

            Try
                ' The sheet stays unprotected for the whole rebuild and is protected again in
                ' Finally, so it is re-protected even when a merge or shape call throws.
                Me.frmEstimate.UnprotectBOQ()
                wbView.BeginUpdate()

                'première chose à faire, bien effacer tous les boutons "outline"
                For Each sh As SpreadsheetGear.Shapes.IShape In ExpandedWorksheet.Shapes
                    ' Old buttons are found by name; every shape this method draws is named
                    ' "Outline", so a rebuild never stacks a second set, and any other shape with
                    ' that name is deleted too.
                    If sh.Name = "Outline" Then sh.Delete()
                Next

                'récupére la liste des colonnes qui sont collapsables
                Dim Line As String() = Me.frmEstimate.BoQCollapsedCols.Split(CType(",", Char()))
                ' Each setting is a comma-separated list of numeric field ids; items that
                ' IsNumeric rejects are skipped, so an empty setting gives an empty list.
                AllowCollapsed = New List(Of Integer)
                For Each Item As String In Line
                    If (IsNumeric(Item)) Then AllowCollapsed.Add(CInt(Item))
                Next

                ' AllowCollapsed is checked against the first visible column of a group to decide
                ' whether the group is drawn collapsed; ShowColumnsWhenCollapsed names the columns
                ' that stay visible in a collapsed group.
                Line = Me.frmEstimate.BoQShowColsWhenCollapsed.Split(CType(",", Char()))
                ShowColumnsWhenCollapsed = New List(Of Integer)
                For Each Item As String In Line
                    If (IsNumeric(Item)) Then ShowColumnsWhenCollapsed.Add(CInt(Item))
                Next


                'd'abord rechercher si des cellules sont déjà mergées : 
                full = ""
                ' The current run's text is held in full and its starting column in first. Because
                ' full starts empty, consecutive empty header cells from column 26 onward form a
                ' run too and get merged like any other.
                first = 26
                UnMergeHeader()

                ' A run ends when the row 10 text changes, and it is merged only when it spans at
                ' least two columns (i - 1 > first). Example: texts A,A,A,B at columns 26–29 merge
                ' 26–28 when i reaches 29, and B starts a new run at 29.
                For i = 26 To MaxCol
                    If ExpandedWorksheet.Cells(10, i).Text <> full Then
                        If i - 1 > first Then
                            CommonUtility.SafeMergeRange(ExpandedWorksheet.Cells(10, first, 10, i - 1))
                            ExpandedWorksheet.Cells(10, first, 10, i - 1).Borders.LineStyle = SpreadsheetGear.LineStyle.None
                        End If
                        full = ExpandedWorksheet.Cells(10, i).Text
                        first = i
                    End If
                Next
                ' The loop never closes the last run, so it is merged here up to MaxCol, again
                ' only when it spans two or more columns.
                If MaxCol > first Then
                    CommonUtility.SafeMergeRange(ExpandedWorksheet.Cells(10, first, 10, MaxCol))
                    ExpandedWorksheet.Cells(10, first, 10, MaxCol).Borders.LineStyle = SpreadsheetGear.LineStyle.None
                End If

                'puis merger les colonnes du Header pour des cellules identiques ( 2 premieres lignes )

                For i = 26 To MaxCol
                    ' Second pass: a header cell not merged across columns takes row 11 into a
                    ' vertical merge when the row 11 cell is empty.
                    If ExpandedWorksheet.Cells(10, i).MergeArea.ColumnCount = 1 Then
                        'premier pas, merge verticale
                        If ExpandedWorksheet.Cells(11, i).Text = "" Then
                            CommonUtility.SafeMergeRange(ExpandedWorksheet.Cells(10, i, 11, i))
                            ExpandedWorksheet.Cells(10, i, 11, i).Borders.LineStyle = SpreadsheetGear.LineStyle.None
                        End If
                    Else
                        ' For a horizontal group only its leftmost column acts; rows 10 and 11 are
                        ' merged over the whole span only if every row 11 cell in it is empty.
                        If i = ExpandedWorksheet.Cells(10, i).MergeArea.Column Then
                            'premier pas, merge verticale
                            merged = False
                            For j = i To i + ExpandedWorksheet.Cells(10, i).MergeArea.ColumnCount - 1
                                If ExpandedWorksheet.Cells(11, j).Text <> "" Then
                                    merged = True
                                    Exit For
                                End If
                            Next
                            If merged = False Then
                                CommonUtility.SafeMergeRange(ExpandedWorksheet.Cells(10, i, 11, i + ExpandedWorksheet.Cells(10, i).MergeArea.ColumnCount - 1))
                                ExpandedWorksheet.Cells(10, i, 11, i + ExpandedWorksheet.Cells(10, i).MergeArea.ColumnCount - 1).Borders.LineStyle = SpreadsheetGear.LineStyle.None
                            End If
                            ' Moves the loop counter to the group's last column so Next resumes
                            ' after the group; e.g. a group starting at 30 with 3 columns sets i
                            ' to 32, and the next pass runs with 33.
                            i = i + ExpandedWorksheet.Cells(10, i).MergeArea.ColumnCount - 1
                        End If
                    End If
                Next


                'tous les boutons "outline" ont bien été efffacé plus haut
                'il faut les reposer si besoin
                CollapsedColumns.Clear()
                Dim ColumnCollapseIsReady As Integer

                ' Third pass, over each horizontal group: it counts the visible columns, reading
                ' the hidden state from row 0's EntireColumn, and records the first visible one
                ' plus those whose row 1 id is in ShowColumnsWhenCollapsed. A button is drawn only
                ' when at least two columns are visible. CollapsedColumns was cleared just above,
                ' so afterwards it holds only the groups drawn collapsed in this rebuild.
                For ColIndex As Integer = 26 To MaxCol
                    Dim OkToHide As Integer
                    Dim FirstVisibleColumn As Integer
                    Dim LeftMostSimpleVisibleColumn As Integer

                    If ExpandedWorksheet.Cells(10, ColIndex).MergeArea.ColumnCount > 1 Then
                        'on verifie que c'est la cellule de départ
                        If ColIndex = ExpandedWorksheet.Cells(10, ColIndex).MergeArea.Column Then
                            'calcule le nombre de colonnes visible 
                            OkToHide = 0
                            FirstVisibleColumn = 0
                            LeftMostSimpleVisibleColumn = 0
                            ReadyColumns = New List(Of Integer)
                            For ColumnIndex = ColIndex To ColIndex + ExpandedWorksheet.Cells(10, ColIndex).MergeArea.ColumnCount - 1
                                If Not ExpandedWorksheet.Cells(0, ColumnIndex).EntireColumn.Hidden Then
                                    ' OkToHide is still 0 only for the first visible column, so
                                    ' FirstVisibleColumn keeps that one.
                                    If OkToHide = 0 Then FirstVisibleColumn = ColumnIndex
                                    ' Row 1 must hold a value CInt can convert; a column matched
                                    ' here stays shown when its group is collapsed.
                                    If ShowColumnsWhenCollapsed.Contains(CInt(ExpandedWorksheet.Cells(1, ColumnIndex).Value)) Then
                                        If LeftMostSimpleVisibleColumn = 0 Then LeftMostSimpleVisibleColumn = ColumnIndex
                                        ReadyColumns.Add(ColumnIndex)
                                    End If
                                    OkToHide = OkToHide + 1
                                End If
                            Next

                            If OkToHide > 1 Then
                                ' The button sits on the first visible column, or, for a group
                                ' that will be collapsed, on the leftmost column that stays shown,
                                ' so it is not drawn over a column about to be hidden. Example:
                                ' visible 40, 41, 42, only 42 listed in ShowColumnsWhenCollapsed,
                                ' and 40's id in AllowCollapsed: the button goes on 42.
                                ColumnCollapseIsReady = FirstVisibleColumn
                                If AllowCollapsed.Contains(CInt(ExpandedWorksheet.Cells(1, FirstVisibleColumn).Value)) Then
                                    If LeftMostSimpleVisibleColumn > 0 Then
                                        ColumnCollapseIsReady = LeftMostSimpleVisibleColumn
                                    End If
                                End If

                                ' ColumnToPoints and RowToPoints give left and top edges in
                                ' points, so the gap between rows 10 and 11 is the height of row
                                ' 10 and their mean is its vertical middle.
                                Dim firstpoint As Double = ExpandedWorksheet.WindowInfo.ColumnToPoints(ColumnCollapseIsReady)
                                Dim wFirstRowPoint As Double = ExpandedWorksheet.WindowInfo.RowToPoints(10)
                                Dim wSecondRowPoint As Double = ExpandedWorksheet.WindowInfo.RowToPoints(11)

                                ' The button size is half the row height, capped at 8, then
                                ' halved, rounded with RoundNumber and doubled, so it comes out
                                ' even; e.g. a 20-point row gives 10, capped to 8, halved to 4,
                                ' doubled back to 8.
                                Dim CenterOfLine As Double = (wSecondRowPoint - wFirstRowPoint) / 2
                                CenterOfLine = Math.Min(CenterOfLine, 8)
                                CenterOfLine = CenterOfLine / 2
                                CenterOfLine = RoundNumber(CenterOfLine, 0)
                                CenterOfLine = CenterOfLine * 2

                                ' The horizontal bar starts half a size, less 1 point, right of
                                ' the column's left edge and runs one size long, centred
                                ' vertically in row 10.
                                Dim StartPointForLine As Double = firstpoint + CenterOfLine / 2 - 1
                                Dim EndPointForLine As Double = StartPointForLine + CenterOfLine
                                Dim CenterHeightPoint As Double = (wFirstRowPoint + wSecondRowPoint) / 2

                                Dim LineInCell As SpreadsheetGear.Shapes.IShape = ExpandedWorksheet.Shapes.AddLine(StartPointForLine, CenterHeightPoint, EndPointForLine, CenterHeightPoint)
                                LineInCell.Name = "Outline"
                                LineInCell.Line.Weight = 2


                                ' A collapsible group also gets a vertical bar through the middle
                                ' of the horizontal one, forming a plus sign, and its first
                                ' visible column is recorded in CollapsedColumns.
                                If AllowCollapsed.Contains(CInt(ExpandedWorksheet.Cells(1, FirstVisibleColumn).Value)) Then
                                    Dim VerticalLineInCell As SpreadsheetGear.Shapes.IShape = ExpandedWorksheet.Shapes.AddLine((StartPointForLine + EndPointForLine) / 2, CenterHeightPoint - CenterOfLine / 2, (StartPointForLine + EndPointForLine) / 2, CenterHeightPoint + CenterOfLine / 2)
                                    VerticalLineInCell.Name = "Outline"
                                    VerticalLineInCell.Line.Weight = 2
                                    CollapsedColumns.Add(FirstVisibleColumn)

                                    ' If no column of the group is in ShowColumnsWhenCollapsed,
                                    ' the first visible column stays shown, so a collapsed group
                                    ' never vanishes completely.
                                    If ReadyColumns.Count = 0 Then ReadyColumns.Add(FirstVisibleColumn)
                                    ' Hides every column from the first visible one to the group's
                                    ' end that is not kept; columns left of the first visible one
                                    ' are already hidden.
                                    For index As Integer = FirstVisibleColumn To ColIndex + ExpandedWorksheet.Cells(10, ColIndex).MergeArea.ColumnCount - 1
                                        If Not ReadyColumns.Contains(index) Then
                                            ExpandedWorksheet.Cells(0, index).EntireColumn.Hidden = True
                                        End If
                                    Next
                                End If
                            End If

                        End If
                    End If
                Next

            Finally
                ' Runs even after an exception, so view updates resume and the sheet is protected
                ' again.
                wbView.EndUpdate()
                Me.frmEstimate.ProtectBOQ()
            End Try

        End Sub


        ''' <summary>
        ''' importe toutes les valeurs entre 2 étapes/ressources à partir d'une colonne de type étape ou ressource
        ''' </summary>
        ''' <remarks></remarks>
        Friend Sub ImportAllColumnValuesFromColumn()
            ' Takes the selected column of ExpandedWorksheet as the column to fill and the column
            ' picked in frmImportColumnValuesWBS as the other side of the copy. Every path through
            ' the loop body below ends in Exit Sub or Exit For, so only the first area of the
            ' selection is ever acted on.
            Dim RngAll As SpreadsheetGear.IRange

            RngAll = wbView.RangeSelection
            ' No selection, or a selection on another sheet, ends the command without a message.
            If IsNothing(RngAll) Then Exit Sub

            If Not RngAll.Worksheet Is ExpandedWorksheet Then Exit Sub

            'on verifie qu'on a une selection claire, et on prend la source dans la deuxieme colonne
            For Each rng As SpreadsheetGear.IRange In RngAll.Areas
                ' An area wider than one column stops the command with a message.
                If rng.ColumnCount > 1 Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.MustSelectOneAndOnlyOne, MsgBoxStyle.Exclamation, My.Resources.Resources.PleaseSelectOneColumn)
                    Exit Sub
                End If

                Dim column As Integer = rng.Column

                Dim ColDef As WbsField
                ' The field is found through the column's numeric id; an unknown field or a hidden
                ' column leaves the loop without a message.
                ColDef = WbsFieldsRepository.GetField(GetColumnNumericIdInExpanded(column))
                If IsNothing(ColDef) Then Exit For
                If ExpandedWorksheet.Cells(0, column).EntireColumn.Hidden Then Exit For

                'on rassemble tous les champs numériques éditables
                Dim AllExistingRatioColumns As New List(Of String)
                ' Collects the ColumnId of each numeric column of the T_WBS_MINUTES table except
                ' QUANTITY_FOR_EVALUATION_WBS and PERCENT_TO_ALLOCATE_TO_WBS. A formula field
                ' whose ConstructedID is in this list counts as eligible below.
                Dim AllColumns As List(Of ColumnDefiner) = estimate.GetAllMinutesFieldsDefinition()
                For Each aColdef As ColumnDefiner In AllColumns
                    If aColdef.FromWhichTableWBS = FromWhichTableEnum.T_WBS_MINUTES Then
                        If aColdef.ColumnId = "QUANTITY_FOR_EVALUATION_WBS" Then Continue For
                        If aColdef.ColumnId = "PERCENT_TO_ALLOCATE_TO_WBS" Then Continue For
                        If aColdef.FieldFormat = FieldFormat.Numeric Then AllExistingRatioColumns.Add(aColdef.ColumnId)
                    End If
                Next

                Dim IsRelevantFormula As Boolean = False
                If ColDef.Kind = WbsFieldKind.Formula Then
                    If AllExistingRatioColumns.Contains(ColDef.ConstructedID) Then IsRelevantFormula = True
                End If
                ' The selected column must allow editing, have no formula, and be free text, the
                ' WBS quantity or one of those formula fields; otherwise the command stops with a
                ' message.
                If Not ColDef.EditAllowed OrElse ColDef.HasFormula OrElse
                    (ColDef.Kind <> WbsFieldKind.EdiText AndAlso ColDef.Mnemonic <> "WBS_Quantity" AndAlso Not IsRelevantFormula) Then
                    MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.CanOnlyImportToAFreeColumn, ControlChars.NewLine), MsgBoxStyle.Exclamation, My.Resources.Resources.CannotImportHere)
                    Exit Sub
                End If

                Dim ColName As String = ColDef.Mnemonic

                ' Builds one dialog entry for each field that passes the same test as the selected
                ' column. The entry comes from the field's first visible column in 26–255, other
                ' than the selected one, whose row 10 or row 11 header is not empty.
                Dim AllFields As IEnumerable(Of WbsField) = WbsFieldsRepository.GetAllFields()
                Dim AllUsableComboboxItems As New List(Of String)
                For Each fld As WbsField In AllFields
                    Dim IsFormula As Boolean = False
                    If fld.Kind = WbsFieldKind.Formula Then
                        If AllExistingRatioColumns.Contains(fld.ConstructedID) Then IsFormula = True
                    End If

                    If Not fld.EditAllowed OrElse fld.HasFormula OrElse
                        (fld.Kind <> WbsFieldKind.EdiText AndAlso fld.Mnemonic <> "WBS_Quantity" AndAlso Not IsFormula) Then
                        Continue For
                    End If

                    For i As Integer = 26 To 255
                        If i = column Then Continue For

                        If ExpandedWorksheet.Cells(0, i).EntireColumn.Hidden Then Continue For
                        If GetColumnNumericIdInExpanded(i) <> fld.NumericID Then Continue For

                        ' Header text is read from the top-left cell of each merge area, where a
                        ' merged range keeps its value; line breaks become spaces so the label
                        ' fits on one line.
                        Dim first As String = ExpandedWorksheet.Cells(10, i).EntireMergeArea.Cells(0, 0).Text.Trim
                        Dim msg As String = first.Replace(vbCr, " ").Replace(vbLf, " ")

                        Dim second As String = ExpandedWorksheet.Cells(11, i).EntireMergeArea.Cells(0, 0).Text.Trim.Trim
                        Dim msg2 As String = second.Replace(vbCr, " ").Replace(vbLf, " ")

                        ' The label is "row10 / row11", or just the non-empty one of the two; e.g.
                        ' "Costs" and "Labour" give "Costs / Labour".
                        If first <> "" OrElse second <> "" Then
                            Dim all As String = ""
                            If first = "" Then
                                all = msg2
                            ElseIf second = "" Then
                                all = msg
                            Else : all = msg & " / " & msg2
                            End If
                            ' The 1000 spaces push the numeric id far to the right so label and id
                            ' can be cut apart by position after the dialog; this expects labels
                            ' shorter than 500 characters.
                            AllUsableComboboxItems.Add(all & Space(1000) & fld.NumericID.ToString)
                            Exit For
                        End If
                    Next
                Next

                ' If no visible, eligible column has a header, the command stops with a message.
                If AllUsableComboboxItems.Count = 0 Then
                    MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.NoVisibleAndEditableColumn, ControlChars.NewLine), MsgBoxStyle.Exclamation, My.Resources.Resources.NeitherVisibleNorEditableColumn)
                    Exit Sub
                End If


                Dim frm As New frmImportColumnValuesWBS(AllUsableComboboxItems)
                frm.ShowDialog()


                Dim importSelected As String = ""
                If Not IsNothing(frm) Then
                    importSelected = frm.importSelected
                    frm.Dispose()
                End If
                ' An empty result from the dialog means nothing was chosen.
                If importSelected = "" Then Exit Sub


                ' Position 900 falls inside the padding for any label shorter than 900 characters,
                ' so trimming leaves only the id. Example: "Costs / Labour" (14 characters), 1000
                ' spaces and "42" give 114 spaces and "42" from Substring(900), hence 42.
                Dim ColumnBeginningID As Integer = CInt(importSelected.Substring(900).Trim)
                Dim SourceDef As WbsField = WbsFieldsRepository.GetField(ColumnBeginningID)

                ' For the WBS quantity, the two flags come from the editing options, each set when
                ' the matching tree does not allow editing the quantity. For other fields they
                ' come from EditContext bits, where the nomenclature bit also sets the WBS flag.
                Dim ReadByWBS As Boolean = False
                Dim ReadByBranch As Boolean = False
                If ColDef.Mnemonic = "WBS_Quantity" Then
                    If Not estimate.EditingOptions.GetFlag(clEditingOptions.FL.AllowEditingOfQuantityInDecompositionTree) Then ReadByWBS = True
                    If Not estimate.EditingOptions.GetFlag(clEditingOptions.FL.AllowEditingOfQuantityInDetailTree) Then ReadByBranch = True
                Else
                    If (ColDef.EditContext And EditContextEnum.FromDecompositionScreen) <> 0 Then ReadByWBS = True
                    If (ColDef.EditContext And EditContextEnum.FromDetailsScreen) <> 0 Then ReadByBranch = True
                    If (ColDef.EditContext And EditContextEnum.FromNomenclature) <> 0 Then ReadByWBS = True
                End If

                ' Same derivation, applied to the column picked in the dialog.
                Dim WriteByWBS As Boolean = False
                Dim WriteByBranch As Boolean = False
                If SourceDef.Mnemonic = "WBS_Quantity" Then
                    If Not estimate.EditingOptions.GetFlag(clEditingOptions.FL.AllowEditingOfQuantityInDecompositionTree) Then WriteByWBS = True
                    If Not estimate.EditingOptions.GetFlag(clEditingOptions.FL.AllowEditingOfQuantityInDetailTree) Then WriteByBranch = True
                Else
                    If (SourceDef.EditContext And EditContextEnum.FromDecompositionScreen) <> 0 Then WriteByWBS = True
                    If (SourceDef.EditContext And EditContextEnum.FromDetailsScreen) <> 0 Then WriteByBranch = True
                    If (SourceDef.EditContext And EditContextEnum.FromNomenclature) <> 0 Then WriteByWBS = True
                End If

                ' The command stops if the picked column has neither flag, if the selected column
                ' has neither, or if the flags do not pair up.
                If WriteByWBS = False AndAlso WriteByBranch = False Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.CannotCopyBecauseTarget, MsgBoxStyle.Exclamation, My.Resources.Resources.CannotWriteToTarget)
                    Exit Sub
                End If
                If ReadByWBS = False AndAlso ReadByBranch = False Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.CannotCopyBecauseSource, MsgBoxStyle.Exclamation, My.Resources.Resources.CannotReadFromSourceColumn)
                    Exit Sub
                End If
                ' AndAlso binds tighter than OrElse, so this reads (not ReadByWBS and not
                ' WriteByBranch) or (not ReadByBranch and not WriteByWBS). Example: a selected
                ' column with only the WBS flag and a picked column with only the branch flag
                ' stops here through the second pair.
                If ReadByWBS = False AndAlso WriteByBranch = False OrElse ReadByBranch = False AndAlso WriteByWBS = False Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.CanotCopyBecauseCombination, MsgBoxStyle.Exclamation, My.Resources.Resources.NothingToCopy)
                    Exit Sub
                End If

                'on sait de quoi il s'agit donc on lance la copie
                Dim SourceTitle As String = importSelected.Substring(0, 500).Trim
                Dim ItemIDs As List(Of String) = Nothing
                ' This is a single-line Else If. With one flag set, the ids come from branches
                ' when the WBS flag is off and from minutes when the branch flag is off; with both
                ' set, the list stays Nothing.
                If ReadByWBS = False Then ItemIDs = GetWBSBranchesIDs() Else If ReadByBranch = False Then ItemIDs = GetWBSMinutesIDs()
                Dim TargetIDs As List(Of String) = Nothing
                If WriteByWBS = False Then TargetIDs = GetWBSBranchesIDs() Else If WriteByBranch = False Then TargetIDs = GetWBSMinutesIDs()

                'on garde les IDs qui sont concernés par la copie : celui de la colonne cible et celui de la colonne source
                Dim IDsToCopy As List(Of String) = New List(Of String)
                ' IDsToCopy becomes the union of both lists, the selected column's ids first, each
                ' id once; when both are Nothing it stays empty.
                If Not IsNothing(ItemIDs) Then
                    For Each id As String In ItemIDs
                        IDsToCopy.Add(id)
                    Next
                End If
                If Not IsNothing(TargetIDs) Then
                    For Each id As String In TargetIDs
                        If IDsToCopy.Contains(id) = False Then IDsToCopy.Add(id)
                    Next
                End If

                Dim copyValuesForEtapes As Dictionary(Of String, QDAPI.Estimate.ImageOfDataBOQFreeCols) = Nothing
                Dim etapeWithNullValues As List(Of String) = New List(Of String)
                ' For the WBS quantity, values come from GetValuesForWBSQuantityColumn; entries
                ' whose key has a text value in CondensedWorksheet are then replaced by that text.
                If ColName = "WBS_Quantity" Then
                    Dim copyValuesForEtapesandResources As Dictionary(Of String, QDAPI.Estimate.ImageOfDataBOQFreeCols) = estimate.GetValuesForWBSQuantityColumn(IDsToCopy)
                    Dim CondensedItems As New Dictionary(Of String, String)
                    ' Scans CondensedWorksheet from row 2 for 24-character ids in column 220 that
                    ' are not in IDsToCopy, keeping the text of column 3; Dictionary.Add throws if
                    ' one id appears on two rows.
                    For line As Integer = 2 To CondensedWorksheet.UsedRange.RowCount - 1
                        Dim whichID As String = CondensedWorksheet.Cells(line, 220).Text.Trim
                        If whichID.Length = 24 Then
                            If IsNothing(IDsToCopy) OrElse Not IDsToCopy.Contains(whichID) Then
                                'il doit être pris dans la feuille CondensedWorksheet
                                If CondensedWorksheet.Cells(line, 3).ValueType = SpreadsheetGear.ValueType.Text Then
                                    CondensedItems.Add(whichID, CType(CondensedWorksheet.Cells(line, 3).Value, String).ToString)
                                End If
                            End If
                        End If
                    Next
                    copyValuesForEtapes = New Dictionary(Of String, QDAPI.Estimate.ImageOfDataBOQFreeCols)
                    For Each aKvp As KeyValuePair(Of String, QDAPI.Estimate.ImageOfDataBOQFreeCols) In copyValuesForEtapesandResources
                        If CondensedItems.ContainsKey(aKvp.Key) Then
                            Dim aNewSpecialValue As QDAPI.Estimate.ImageOfDataBOQFreeCols
                            aNewSpecialValue = Nothing
                            ' The replacement keeps rowinWBS, sets numericValue to 0 and useWhat
                            ' to 1 with the text value, and its key is recorded in
                            ' etapeWithNullValues.
                            aNewSpecialValue.rowinWBS = aKvp.Value.rowinWBS
                            aNewSpecialValue.numericValue = 0
                            aNewSpecialValue.textValue = CondensedItems(aKvp.Key).Trim
                            aNewSpecialValue.useWhat = 1
                            copyValuesForEtapes.Add(aKvp.Key, aNewSpecialValue) : etapeWithNullValues.Add(aKvp.Key)
                        Else
                            copyValuesForEtapes.Add(aKvp.Key, aKvp.Value)
                        End If
                    Next
                Else : copyValuesForEtapes = estimate.GetValuesForFreeColumn(ColName, IDsToCopy)
                End If

                Dim copyValuesTargetForEtapes As Dictionary(Of String, QDAPI.Estimate.ImageOfDataBOQFreeCols) = Nothing
                ' The picked column's values are gathered the same way, but replaced keys are not
                ' added to etapeWithNullValues.
                If SourceDef.Mnemonic = "WBS_Quantity" Then
                    Dim copyValuesForEtapesandResources As Dictionary(Of String, QDAPI.Estimate.ImageOfDataBOQFreeCols) = estimate.GetValuesForWBSQuantityColumn(IDsToCopy)
                    Dim CondensedItems As New Dictionary(Of String, String)
                    For line As Integer = 2 To CondensedWorksheet.UsedRange.RowCount - 1
                        Dim whichID As String = CondensedWorksheet.Cells(line, 220).Text.Trim
                        If whichID.Length = 24 Then
                            If IsNothing(IDsToCopy) OrElse Not IDsToCopy.Contains(whichID) Then
                                'il doit être pris dans la feuille CondensedWorksheet
                                If CondensedWorksheet.Cells(line, 3).ValueType = SpreadsheetGear.ValueType.Text Then
                                    CondensedItems.Add(whichID, CType(CondensedWorksheet.Cells(line, 3).Value, String).ToString)
                                End If
                            End If
                        End If
                    Next
                    copyValuesTargetForEtapes = New Dictionary(Of String, QDAPI.Estimate.ImageOfDataBOQFreeCols)
                    For Each aKvp As KeyValuePair(Of String, QDAPI.Estimate.ImageOfDataBOQFreeCols) In copyValuesForEtapesandResources
                        If CondensedItems.ContainsKey(aKvp.Key) Then
                            Dim aNewSpecialValue As QDAPI.Estimate.ImageOfDataBOQFreeCols
                            aNewSpecialValue = Nothing
                            aNewSpecialValue.rowinWBS = aKvp.Value.rowinWBS
                            aNewSpecialValue.numericValue = 0
                            aNewSpecialValue.textValue = CondensedItems(aKvp.Key).Trim
                            aNewSpecialValue.useWhat = 1
                            copyValuesTargetForEtapes.Add(aKvp.Key, aNewSpecialValue)
                        Else
                            copyValuesTargetForEtapes.Add(aKvp.Key, aKvp.Value)
                        End If
                    Next
                Else : copyValuesTargetForEtapes = estimate.GetValuesForFreeColumn(SourceDef.Mnemonic, IDsToCopy)
                End If

                'si la colonne cible elle-même est un facteur alors ca s'adapte automatiquement au reste des facteurs
                Dim AdaptWhenLinkedToTypeOfRessourceFacteur As Boolean = False
                ' ColName is a mnemonic compared with the ColumnIds collected above; a match sets
                ' the flag passed to both undo calls.
                If AllExistingRatioColumns.Contains(ColName) Then AdaptWhenLinkedToTypeOfRessourceFacteur = True

                'on lance !!! 
                clUndo.BeginTransaction(String.Format(My.Resources.Resources.CopyAllValuesToColumn, SourceTitle), GetPositionInfo, True)
                ' The copy runs in the undo transaction opened just above:
                ' WriteInfoForCopyToColumn is called before CopyFromColumnToColumn with the same
                ' arguments, and a False result rolls back while True commits.
                Try
                    clUndo.WriteInfoForCopyToColumn(ColDef, column, SourceTitle, AdaptWhenLinkedToTypeOfRessourceFacteur, copyValuesForEtapes, copyValuesTargetForEtapes, IDsToCopy, etapeWithNullValues)
                    If Not clUndo.CopyFromColumnToColumn(ColDef, column, SourceTitle, AdaptWhenLinkedToTypeOfRessourceFacteur, copyValuesForEtapes, copyValuesTargetForEtapes, IDsToCopy, etapeWithNullValues) Then
                        clUndo.RollBackTransaction()
                    Else
                        clUndo.CommitTransaction(Nothing)
                    End If
                    Exit Sub

                Catch ex As Exception
                    ' Any exception rolls the transaction back and shows the message followed by
                    ' the exception text.
                    clUndo.RollBackTransaction()
                    MdlCommonQDV.MsgBox(My.Resources.Resources.CannotCopyToTarget + vbCrLf + vbCrLf + ex.Message)
                    Exit Sub
                End Try
            Next
        End Sub

#End Region

    End Class

End Namespace
