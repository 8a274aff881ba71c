' Sorts a block of rows in the expanded report worksheet and merges rows whose sort-key columns
' all match into one row holding their summed totals. For call-off contract reports it then
' inserts extra rows, either per item family or per tree-structure key. Family mode adds header,
' subtotal, coefficient and total rows; tree mode adds nested header, subtotal and spacing rows.
' RowInExpanded and LastPointOfInsertion are passed ByRef and are adjusted on every row deletion
' or insertion, so the caller's pointers stay past the block. SortRows reads FamilyCoefficients in
' family mode, so GetMarketCoefficientsAndNamesFromOverhead must fill it first.
Namespace Quick_Devis.NET
Partial Public Class clReportsWBS
	Inherits clReports
	Implements MelneRia.IEditColumns




    ''' <summary>
    ''' FirstRow and LastRow are zero-based and inclusive. Level is the outline level of the
    ''' enclosing section, and rows inserted here get Level + 1.
    ''' </summary>
    Private Sub SortRows(ByVal FirstRow As Integer, ByVal LastRow As Integer, ByRef RowInExpanded As Integer, ByRef LastPointOfInsertion As Integer, ByVal Level As Integer)
        ' An empty or inverted range leaves the sheet and both ByRef pointers untouched.
        If LastRow < FirstRow Then Exit Sub

        'Tri
        Dim SortingKeys As New List(Of SpreadsheetGear.SortKey)
        For Each fld As Integer In SortingColumns
            ' TextAsNumbers makes numeric-looking text in key columns sort by numeric value rather
            ' than character by character.
            SortingKeys.Add(New SpreadsheetGear.SortKey(fld, SpreadsheetGear.SortOrder.Ascending, SpreadsheetGear.SortDataOption.TextAsNumbers))
        Next
        ExpandedWorksheet.Range(FirstRow, 0, LastRow, 0).EntireRow.Sort(SpreadsheetGear.SortOrientation.Rows, True, SortingKeys.ToArray)

		' Each TreeStructureDic key gets a depth by keeping a stack of the earlier keys that are
		' prefixes of it. With keys "1", "1.1", "1.1.2", "2" in that order, the depths come out as
		' 1, 2, 3, 1. The result depends on the keys being listed parent before child. Matching is
		' by plain string prefix.
		Dim dicLevels As New Dictionary(Of String, Integer)
		If (ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso TreeStructureDic IsNot Nothing) Then
			Dim temp As New List(Of String)
			For Each elt As String In TreeStructureDic.Keys
				For Each s As String In New List(Of String)(temp)
					If (Not elt.StartsWith(s)) Then
						temp.Remove(s)
					End If
				Next
				If (Not temp.Contains(elt)) Then
					temp.Add(elt)
				End If
				dicLevels.Add(elt, temp.Count)
			Next

			Dim lev As Integer = 0
			For Row As Integer = FirstRow To LastRow
				' Column 25 holds the text matched by prefix against the structure keys. The
				' chosen key is copied into the TreeStructure column.
				Dim item As String = ExpandedWorksheet.Cells(Row, 25).Text
				Dim found As Integer = -1
				For i = lev To TreeStructureDic.Count - 1
					If (ReportSettings.ReportLevel < 0 OrElse (dicLevels(TreeStructureDic.Keys(i)) <= ReportSettings.ReportLevel)) Then
						If (item.StartsWith(TreeStructureDic.Keys(i))) Then found = i
					End If
				Next
				If (found = -1) Then
					If (lev > 0) Then
						For EffRow As Integer = Row To LastRow
							ExpandedWorksheet.Cells(EffRow, 25).Value = ""
							ExpandedWorksheet.Cells(EffRow, ReportColumn.TreeStructure).Value = ""
						Next
						Exit For
					Else
						' A row matching no key gets empty cells, so the re-sort below groups it
						' with the other unmatched rows.
						ExpandedWorksheet.Cells(Row, 25).Value = ""
						ExpandedWorksheet.Cells(Row, ReportColumn.TreeStructure).Value = ""
					End If
				Else
					' The leading apostrophe stores the key as text, so keys like "1.10" are not
					' turned into numbers.
					ExpandedWorksheet.Cells(Row, ReportColumn.TreeStructure).Value = "'" + TreeStructureDic.Keys(found)
				End If
			Next

			'Re-tri pour classer les lignes vides en début de tableau
			ExpandedWorksheet.Range(FirstRow, 0, LastRow, 0).EntireRow.Sort(SpreadsheetGear.SortOrientation.Rows, True, SortingKeys.ToArray)
		End If


        'Runs through sorted data to insert additional rows with totals
        Dim PrevRowInStartWBS As Integer = LastRow 'Initialise pointer in original table to end of range
        'displayes totals of past section before treating rows preceding previous section.
        For rowP As Integer = LastRow - 1 To FirstRow - 1 Step -1
            'if new groupID is reached, display totals of detail rows within group
            For Each fld As Integer In SortingColumns
                ' The walk goes bottom-up, and PrevRowInStartWBS marks the bottom row of the
                ' current group. When any sort column differs from that row, or the walk passes
                ' above FirstRow, the group is rowP+1 to PrevRowInStartWBS. Example: rows 10–14
                ' keyed A,A,B,B,B close the group 12–14 at rowP 11 and the group 10–11 at rowP 9.
                ' The GoTo leaves the inner loop so a group closes only once.
                If (ExpandedWorksheet.Cells(rowP, fld).Value <> ExpandedWorksheet.Cells(PrevRowInStartWBS, fld).Value OrElse rowP = FirstRow - 1) Then
                    If (rowP + 1 < PrevRowInStartWBS) Then ' At least one detail row  in group
                        For Each FormulaThisCol As Integer In TotalFieldsIncludingQty.Keys
                            Dim Total As Double = 0
                            For r As Integer = rowP + 1 To PrevRowInStartWBS
                                ' One non-numeric cell makes the whole column's result #N/A in the
                                ' kept row. Otherwise the sum is written only once the last row is
                                ' reached.
                                If Not IsNumeric(ExpandedWorksheet.Cells(r, FormulaThisCol).Value) Then
                                    ExpandedWorksheet.Cells(rowP + 1, FormulaThisCol).Formula = "=NA()"
                                    Exit For
                                End If
                                Total = Total + ExpandedWorksheet.Cells(r, FormulaThisCol).Value
                                If (r = PrevRowInStartWBS) Then ExpandedWorksheet.Cells(rowP + 1, FormulaThisCol).Value = Total
                            Next
                        Next

                        ' The group's first row keeps the totals and the rows below it are
                        ' deleted. Working bottom-up means the deletions never shift rows still to
                        ' be visited.
                        ExpandedWorksheet.Cells(rowP + 2, 0, PrevRowInStartWBS, 0).EntireRow.Delete()
                        ' Both pointers move up by the number of deleted rows. In the example
                        ' above, that is 2 and then 1.
                        RowInExpanded = RowInExpanded - (PrevRowInStartWBS - (rowP + 1))
                        LastPointOfInsertion = LastPointOfInsertion - (PrevRowInStartWBS - (rowP + 1))
                    End If
                    PrevRowInStartWBS = rowP
                    GoTo MoveToNextRowP
                End If
            Next
MoveToNextRowP:
        Next

        If (ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.IdiqManyQtyHidden) Then
			' RowInExpanded - 1 is taken as the last data row. Families are runs of equal
			' ItemText, found walking upward, so insertions below row i never shift the rows still
			' to be scanned.
			Dim PreviousItemText As String = ExpandedWorksheet.Cells(RowInExpanded - 1, ReportColumn.ItemText).Text
			Dim PrevRowInExp As Integer = RowInExpanded - 1
			For i As Integer = RowInExpanded - 2 To FirstRow - 1 Step -1
				If (ExpandedWorksheet.Cells(i, ReportColumn.ItemText).Text <> PreviousItemText OrElse (i = FirstRow - 1)) Then
					' Two rows go below the family: the subtotal row, then an empty row after it.
					ExpandedWorksheet.Cells(PrevRowInExp + 1, 0, PrevRowInExp + 2, 0).EntireRow.Insert()
					RowInExpanded += 2
					LastPointOfInsertion += 2

					Dim IdOfSubTotal As Integer = PrevRowInExp + 1
					Dim FirstRowOfFamily As Integer = i + 1
					For Each totcol As Integer In TotalFields.Keys
						' Row indexes are zero-based, but A1 references are one-based. For a
						' family in rows 20–24 with its subtotal at 25, this gives
						' =SUM(X$21:X$25), which covers exactly the family rows.
						DetailedValues.SetFormula(IdOfSubTotal, totcol, "=SUM(" & QDAPI.Common.GetColumnAsLetters(totcol) & "$" & Format(FirstRowOfFamily + 1, "0") & ":" & QDAPI.Common.GetColumnAsLetters(totcol) & "$" & Format(IdOfSubTotal, "0") & ")")
					Next
					FormatRow(IdOfSubTotal, ReportRowColors.None, PushOnBoQ.NotPushedOnBOQ, True, False, False)
					DetailedValues.SetNumber(IdOfSubTotal, ReportColumn.SubTotal, 10)
					WriteInDescriptions(IdOfSubTotal, PreviousItemText, ReportColumnAlign.Left_, "Report_TotalFamily", "")
					DetailedValues.SetNumber(IdOfSubTotal, ReportColumn.OutlineLevel_DoNotExport, Level + 1)
					DetailedValues.SetNumber(IdOfSubTotal, ReportColumn.OutlineLevel_Export, Level + 1)

					Dim RowOfCoefficient As Integer = IdOfSubTotal + 1
					If (FamilyCoefficients.ContainsKey(PreviousItemText)) Then
						' When any of the five coefficients differs from 1, the subtotal becomes
						' an italic "before coefficients" row. One row is added per coefficient
						' other than 1, followed by a final family total row.
						If (FamilyCoefficients(PreviousItemText)(0) <> 1 OrElse FamilyCoefficients(PreviousItemText)(1) <> 1 OrElse FamilyCoefficients(PreviousItemText)(2) <> 1 OrElse FamilyCoefficients(PreviousItemText)(3) <> 1 OrElse FamilyCoefficients(PreviousItemText)(4) <> 1) Then
                            WriteInDescriptions(IdOfSubTotal, PreviousItemText, ReportColumnAlign.Left_, "Report_TotalFamily", "Report_BeforeCoeff")
                            ExpandedWorksheet.Cells(IdOfSubTotal, 0).EntireRow.Font.Bold = False
                            ExpandedWorksheet.Cells(IdOfSubTotal, 0).EntireRow.Font.Italic = True
                            DetailedValues.SetNumber(IdOfSubTotal, ReportColumn.SubTotal, 13)

                            Dim RoundLevels As QDAPI.Estimate.RoundingsStruc = estimate.GetRoundingLevels()
							For KdC As Integer = 0 To 4
								Dim coeff As Double = FamilyCoefficients(PreviousItemText)(KdC)
								If (coeff <> 1) Then
									ExpandedWorksheet.Cells(RowOfCoefficient, 0).EntireRow.Insert()
									RowInExpanded += 1
									LastPointOfInsertion += 1

                                    FormatRow(RowOfCoefficient, ReportRowColors.None, PushOnBoQ.NotPushedOnBOQ, True, False, False)
                                    ExpandedWorksheet.Cells(RowOfCoefficient, 0).EntireRow.Font.Bold = False
                                    ExpandedWorksheet.Cells(RowOfCoefficient, 0).EntireRow.Font.Italic = True
                                    DetailedValues.SetNumber(RowOfCoefficient, ReportColumn.SubTotal, 14)
                                    If (ColumnQty >= 0) Then
                                        ExpandedWorksheet.Cells(RowOfCoefficient, ColumnQty).Value = coeff
                                    End If
                                    WriteInDescriptions(RowOfCoefficient, NameCoefficients(KdC), ReportColumnAlign.Left_, "", "")

									For Each totcol As Integer In SellingUnitTotalPairs.Keys
										Dim unittotcol As Integer = SellingUnitTotalPairs(totcol)
										If (IsNumeric(ExpandedWorksheet.Cells(RowOfCoefficient - 1, unittotcol).Value)) Then
											' Each coefficient row rounds the row directly above
											' times its coefficient, so the coefficients compound
											' in order. Columns that are not numeric on the row
											' above get no formula.
											ExpandedWorksheet.Cells(RowOfCoefficient, unittotcol).Formula = "=Round(" & QDAPI.Common.GetColumnAsLetters(unittotcol) & CStr(RowOfCoefficient - 1 + 1) & "*" & CStr(coeff) & CStr(QDAPI.Common.ListSeparator) & CStr(RoundLevels.RoundingDecimalsInBoQ) & ")"
										End If
									Next
									RowOfCoefficient += 1
								End If
							Next
							ExpandedWorksheet.Cells(RowOfCoefficient, 0).EntireRow.Insert()
							RowInExpanded += 1
							LastPointOfInsertion += 1

							' The final total starts as a copy of the subtotal row. Its
							' selling-total columns are then pointed at the last coefficient row
							' above it.
							ExpandedWorksheet.Cells(IdOfSubTotal, 0).EntireRow.Copy(ExpandedWorksheet.Cells(RowOfCoefficient, 0).EntireRow)
							DetailedValues.SetNumber(RowOfCoefficient, ReportColumn.SubTotal, 10)
							FormatRow(RowOfCoefficient, ReportRowColors.None, PushOnBoQ.NotPushedOnBOQ, True, False, False)
							WriteInDescriptions(RowOfCoefficient, PreviousItemText, ReportColumnAlign.Left_, "Report_TotalFamily", "")
							' Only the final total keeps the family's outline level; the
							' pre-coefficient subtotal is set to 0.
							DetailedValues.SetNumber(IdOfSubTotal, ReportColumn.OutlineLevel_DoNotExport, 0)
							DetailedValues.SetNumber(IdOfSubTotal, ReportColumn.OutlineLevel_Export, 0)
							DetailedValues.SetNumber(RowOfCoefficient, ReportColumn.OutlineLevel_DoNotExport, Level + 1)
							DetailedValues.SetNumber(RowOfCoefficient, ReportColumn.OutlineLevel_Export, Level + 1)
							For Each totcol As Integer In SellingUnitTotalPairs.Values
								ExpandedWorksheet.Cells(RowOfCoefficient, totcol).Formula = "=" & QDAPI.Common.GetColumnAsLetters(totcol) & CStr(RowOfCoefficient - 1 + 1)
							Next
						End If
					End If

					' The header row goes in last, above the family's first row, after the rows
					' below it have been built.
					ExpandedWorksheet.Cells(FirstRowOfFamily, 0).EntireRow.Insert()
					RowInExpanded += 1
					LastPointOfInsertion += 1
					DetailedValues.SetNumber(FirstRowOfFamily, ReportColumn.SubTotal, 15)
					FormatRow(FirstRowOfFamily, ReportRowColors.None, PushOnBoQ.NotPushedOnBOQ, True, False, False)
					WriteInDescriptions(FirstRowOfFamily, PreviousItemText, ReportColumnAlign.CenterAcrossColumns, "", "")
					ExpandedWorksheet.Cells(FirstRowOfFamily, 0).EntireRow.AutoFit()


					PrevRowInExp = i
					PreviousItemText = ExpandedWorksheet.Cells(i, ReportColumn.ItemText).Text
				End If
			Next

		Else
			If (ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso TreeStructureDic IsNot Nothing) Then
				' The placeholder only has to differ from the first row's key, so the first row
				' starts a new item.
				Dim PrevItem As String = "#dummy123#"
				' Maps each open structure key to the row of its header. The sorted key order
				' places a prefix key before its extensions, so parents come before children.
				Dim InsertedRowForItem As New SortedList(Of String, Integer)
				Dim RowInExp As Integer = FirstRow
				While RowInExp <= RowInExpanded
					Dim item As String = ExpandedWorksheet.Cells(RowInExp, ReportColumn.TreeStructure).Text
					' RowInExpanded is one past the block. Reaching it closes every key that is
					' still open.
					If (item <> PrevItem OrElse RowInExp = RowInExpanded) Then 'End of Structure item .. insert sub-Total if there was detail rows in it
						Dim NewItems As New List(Of String)
						' Keys that are no longer a prefix of the new item are closed here. They
						' are closed from the last to the first, so the deepest key is closed
						' before its parents.
						For Each it As String In InsertedRowForItem.Keys
							If (Not item.StartsWith(it) OrElse RowInExp = RowInExpanded) Then
								NewItems.Add(it)
							End If
						Next
						For i As Integer = NewItems.Count - 1 To 0 Step -1
							' Only the first subtotal in a run of closings gets an extra empty row
							' in front of it.
							If (i = NewItems.Count - 1) Then 'Last Item in hierarchy
								ExpandedWorksheet.Cells(RowInExp, 0).EntireRow.Insert()
								RowInExpanded += 1
								LastPointOfInsertion += 1
								DetailedValues.SetNumber(RowInExp, ReportColumn.SubTotal, 7)
								ExpandedWorksheet.Cells(RowInExp, 0).EntireRow.RowHeight = ReportSettings.Spacing * 13 / 8
								RowInExp = RowInExp + 1
							End If
							Dim ParentItem As String = NewItems(i)
							ExpandedWorksheet.Cells(RowInExp, 0, RowInExp + 1, 0).EntireRow.Insert()
							RowInExpanded += 2
							LastPointOfInsertion += 2
							Dim SubTotalRow As Integer = RowInExp
							RowInExp = RowInExp + 2

							' The range starts at the key's header row. FirstDetailRow + 1 turns
							' its zero-based index into an A1 row number.
							Dim FirstDetailRow As Integer = InsertedRowForItem(ParentItem)
							For Each totcol As Integer In TotalFields.Keys
								DetailedValues.SetFormula(SubTotalRow, totcol, "=SUM(" & QDAPI.Common.GetColumnAsLetters(totcol) & "$" & Format(FirstDetailRow + 1, "0") & ":" & QDAPI.Common.GetColumnAsLetters(totcol) & "$" & Format(SubTotalRow, "0") & ")")
								DetailedValues.SetFormula(SubTotalRow, totcol, "=SUMIF(R$" & Format(FirstDetailRow + 1, "0") & ":R$" & Format(SubTotalRow, "0") & CStr(QDAPI.Common.ListSeparator) & "C$" & Format(SubTotalRow + 1, "0") & "+1" & CStr(QDAPI.Common.ListSeparator) & QDAPI.Common.GetColumnAsLetters(totcol) & "$" & Format(FirstDetailRow + 1, "0") & ":" & QDAPI.Common.GetColumnAsLetters(totcol) & "$" & Format(SubTotalRow, "0") & ")")
							Next
							FormatRow(SubTotalRow, ReportRowColors.None, PushOnBoQ.NotPushedOnBOQ, True, False, False)
							DetailedValues.SetNumber(SubTotalRow, ReportColumn.SubTotal, 10)
							DetailedValues.SetNumber(SubTotalRow, ReportColumn.OutlineLevel_DoNotExport, Level + 1)
							DetailedValues.SetNumber(SubTotalRow, ReportColumn.OutlineLevel_Export, Level + 1)
							ExpandedWorksheet.Cells(SubTotalRow, 0).EntireRow.AutoFit()
                            DetailedValues.SetNumber(SubTotalRow + 1, ReportColumn.SubTotal, 7)
                            ExpandedWorksheet.Cells(SubTotalRow + 1, 0).EntireRow.RowHeight = ReportSettings.Spacing * 13 / 8

                            Dim ItemToWrite As String = ParentItem
							Dim Description As String = TreeStructureDic(ParentItem)
							' A description of the form "A12-[ Walls ]" splits into ItemToWrite
							' "A12" and Description "Walls". Without a closing bracket after "-[",
							' both stay as they were, and empty brackets give an empty
							' description.
							If (Description.Contains("-[")) Then
								Dim StartBracket As Integer = Description.IndexOf("-[")
								Dim EndBracket As Integer = Description.IndexOf("]")
								If (EndBracket > StartBracket) Then
									ItemToWrite = Description.Substring(0, StartBracket)
									If (EndBracket - StartBracket - 2 > 0) Then
										Description = Description.Substring(StartBracket + 2, EndBracket - StartBracket - 2).Trim()
									Else
										Description = ""
									End If
								End If
							End If
                            WriteInDescriptions(SubTotalRow, If(ReportSettings.ReportDescriptionsOnSubTotals, Description, ItemToWrite), ReportColumnAlign.Left_, "Report_TotalChapter", "")

                            InsertedRowForItem.Remove(ParentItem)
							' The subtotal and its following row are hidden when the key's depth
							' is greater than ReportHideTotals. Keys missing from dicLevels are
							' never hidden.
							If (ReportSettings.ReportHideTotals >= 0 AndAlso dicLevels.ContainsKey(ParentItem) AndAlso dicLevels(ParentItem) > ReportSettings.ReportHideTotals) Then
								ExpandedWorksheet.Cells(SubTotalRow, 0, SubTotalRow + 1, 0).EntireRow.Hidden = True
							End If
						Next
						' At the end of the block there are no new keys to open.
						If RowInExp = RowInExpanded Then Exit While
						For Each treestruc As String In TreeStructureDic.Keys
							If (item.StartsWith(treestruc) AndAlso Not InsertedRowForItem.ContainsKey(treestruc)) Then
								' An empty row goes before a new header unless the row above
								' already is one, so two spacing rows never stack up.
								If (ExpandedWorksheet.Cells(RowInExp - 1, ReportColumn.SubTotal).Value <> Rowtype.SpacingRow) Then
									ExpandedWorksheet.Cells(RowInExp, 0).EntireRow.Insert()
                                    DetailedValues.SetNumber(RowInExp, ReportColumn.SubTotal, 7)
                                    ExpandedWorksheet.Cells(RowInExp, 0).EntireRow.RowHeight = ReportSettings.Spacing * 13 / 8
                                    RowInExp += 1
									RowInExpanded += 1
									LastPointOfInsertion += 1
								End If
								ExpandedWorksheet.Cells(RowInExp, 0).EntireRow.Insert()
								ExpandedWorksheet.Cells(RowInExp, 0).EntireRow.Font.Color = SpreadsheetGear.Colors.Black
                                DetailedValues.SetNumber(RowInExp, ReportColumn.SubTotal, 15)
                                FormatRow(RowInExp, ReportRowColors.None, PushOnBoQ.NotPushedOnBOQ, True, False, False)

                                Dim ItemToWrite As String = treestruc
                                Dim Description As String = TreeStructureDic(treestruc)
								If (Description.Contains("-[")) Then
									Dim StartBracket As Integer = Description.IndexOf("-[")
									Dim EndBracket As Integer = Description.IndexOf("]")
									If (EndBracket > StartBracket) Then
										ItemToWrite = Description.Substring(0, StartBracket)
										If (EndBracket - StartBracket - 2 > 0) Then
											Description = Description.Substring(StartBracket + 2, EndBracket - StartBracket - 2).Trim()
										Else
											Description = ""
										End If
									End If
								End If
								ExpandedWorksheet.Cells(RowInExp, ColumnItem).Value = "'" + ItemToWrite
								WriteInDescriptions(RowInExp, Description, ReportColumnAlign.CenterAcrossColumns, "", "")
								ExpandedWorksheet.Cells(RowInExp, 0).EntireRow.AutoFit()
								' The header row is recorded so that the key's subtotal can start
								' its range there when it closes.
								InsertedRowForItem.Add(treestruc, RowInExp)

								RowInExp = RowInExp + 1
								RowInExpanded += 1
								LastPointOfInsertion += 1
							End If

						Next

						PrevItem = item
					End If
					' RowInExp now sits on the data row that triggered the change, which has been
					' pushed down by the inserted rows. This step moves past it.
					RowInExp = RowInExp + 1
				End While
			End If
		End If

	End Sub

	''' <summary>
	''' Builds FamilyCoefficients from every overhead sheet whose IV4 cell reads "COC_FAMILY". Each
	''' family gets an array of five coefficients. NameCoefficients holds a label for each of the
	''' five coefficient slots.
	''' </summary>
	Private Sub GetMarketCoefficientsAndNamesFromOverhead()
		FamilyCoefficients = New Dictionary(Of String, Double())
		For Each Overheadws As SpreadsheetGear.IWorksheet In estimate.GetOverheadWorkbook.Worksheets
			If (Overheadws.Cells("IV4").Text = "COC_FAMILY") Then
				Dim nbOfRows As Integer = estimate.GetNbOfRows(Overheadws)
				Dim lastCol As Integer = QDAPI.Estimate.GetLastColumn(Overheadws)
				Dim MarketCoeffCol(4) As Integer
				For col As Integer = 2 To lastCol
					' In a "MarketCoeff" column, row 9 gives the one-based slot number, which
					' becomes 0–4 here. The label joins the text of the merged row-5 header with
					' the row-6 text.
					If (Overheadws.Cells(8, col).Text = "MarketCoeff") Then
						Dim CoefNb As Integer = Overheadws.Cells(9, col).Value - 1
						MarketCoeffCol(CoefNb) = col
						NameCoefficients(CoefNb) = Overheadws.Cells(5, col).MergeArea(0, 0).Text
						If (Overheadws.Cells(6, col).Text <> "") Then
							If (NameCoefficients(CoefNb) <> "") Then
								NameCoefficients(CoefNb) += " " + Overheadws.Cells(6, col).Text
							Else
								NameCoefficients(CoefNb) = Overheadws.Cells(6, col).Text
							End If
						End If
					End If
				Next
				For row As Integer = HeaderRow2 To HeaderRow2 + nbOfRows - 1
					Dim coeff(4) As Double
					For i As Integer = 0 To 4
						' A slot with no column, or a non-numeric cell, defaults to 1. A
						' coefficient of 1 adds no row in SortRows.
						If (MarketCoeffCol(i) <> 0 AndAlso IsNumeric(Overheadws.Cells(row, MarketCoeffCol(i)).Value)) Then
							coeff(i) = Overheadws.Cells(row, MarketCoeffCol(i)).Value
						Else
							coeff(i) = 1
						End If
					Next
					' The HeaderRow2 row is stored under the empty key.
					If (row = HeaderRow2) Then
						FamilyCoefficients.Add("", coeff)
					Else
						If (VarColsMinutes.ContainsKey("COC_FAMILY") AndAlso Overheadws.Cells(row, 0).Text <> "") Then
							' The family key format depends on the ListBox setting: 2 uses column
							' 0; 3 uses column 0 with column 1 in brackets; 4 uses the reverse; 5
							' uses column 1 alone. Any other value adds nothing.
							Select Case VarColsMinutes("COC_FAMILY").ListBox
								Case 2
									FamilyCoefficients.Add(Overheadws.Cells(row, 0).Text, coeff)
								Case 3
									FamilyCoefficients.Add(Overheadws.Cells(row, 0).Text + "  [" & Overheadws.Cells(row, 1).Text & "]", coeff)
								Case 4
									FamilyCoefficients.Add(Overheadws.Cells(row, 1).Text + "  [" & Overheadws.Cells(row, 0).Text & "]", coeff)
								Case 5
									' Only case 5 checks for an existing key, so when column-1
									' text repeats, the first row's coefficients are kept.
									If (Not FamilyCoefficients.ContainsKey(Overheadws.Cells(row, 1).Text)) Then
										FamilyCoefficients.Add(Overheadws.Cells(row, 1).Text, coeff)
									End If
							End Select
						End If
					End If
				Next
			End If
		Next
    End Sub

End Class
End Namespace
