' Interprets one configuration table from a Word template and stores what it finds in the settings
' object ds. The heading text that precedes the table, passed as text, decides which layout is
' expected: general settings, a minutes pattern, bookmark removal or insertion lists, source
' workbooks, or a WBS pattern. Each branch checks the table's shape with GetColumnCountOfLastRow
' and the row count, then reads cells through GetWholeTextInCell. The function returns an empty
' string on success and otherwise a resource message for the first problem it finds. The ByRef
' FoundTable flag and the class fields SettingsFound and NbOfPatternWBS carry state from one call
' to the next.
Imports GemBox.Document.Tables

Namespace Quick_Devis.NET
Partial Class GemBoxProcess
	''' <summary>
	''' FoundTable is set to True here once a minutes or WBS pattern has been read. A later General
	''' Settings table is then rejected, so settings must come before any pattern. Headings that
	''' match no branch fall through to the final empty return.
	''' </summary>
	Private Function ProceedWithRun(text As String, ByVal SourceTable As GemBox.Document.Tables.Table, ByRef FoundTable As Boolean) As String

		' Heading matching ignores case because both sides go through UCase, so "general settings"
		' also selects this branch.
		If UCase(text) = UCase("General Settings") Then
			' A pattern table has already been read, so settings such as IncludeMinutes would
			' arrive too late for the Pattern for Minutes branch, which reads them.
			If FoundTable = True Then
				ProceedWithRun = My.Resources.Resources.WrongSettingsTable1
				Exit Function
			End If

			' Rows 0 and 1 are the title and parameter rows, so at least one data row (index 2) is
			' needed.
			If SourceTable.Rows.Count < 3 Then
				ProceedWithRun = My.Resources.Resources.WrongSettingsTable2
				Exit Function
			End If

			' Only the last row's cell count is checked. Settings rows are read from cells 0 and
			' 1, and a third column is required in that last row.
			If GetColumnCountOfLastRow(SourceTable) <> 3 Then
				ProceedWithRun = My.Resources.Resources.WrongSettingsTable3
				Exit Function
			End If

			' Each data row is a command in cell 0 and its value in cell 1. Every matched command
			' ends with Continue For, so only the fallthrough at the end of the loop reports an
			' unknown command.
			For i As Integer = 2 To SourceTable.Rows.Count - 1
				Dim command As String = Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(0)))

				If UCase(command) = UCase("Language") Then
					' The stored language is trimmed and uppercased. A two-letter code such as
					' "FR" is accepted, and so is a five-character code with a dash in position 3
					' such as "FR-BE". "FRA" (length 3) or "FR_BE" (no dash) returns
					' BadLanguageString.
					ds.language = Trim(UCase(GetWholeTextInCell(SourceTable.Rows(i).Cells(1))))

					If Len(ds.language) = 2 Then

					ElseIf Len(ds.language) = 5 Then
						If Mid(ds.language, 3, 1) = "-" Then

						Else
							ProceedWithRun = My.Resources.Resources.BadLanguageString
							Exit Function
						End If
					Else
						ProceedWithRun = My.Resources.Resources.BadLanguageString
						Exit Function
					End If

					Continue For
				End If

				' The value is compared after trimming and uppercasing, so "wbsAndMinutes" matches
				' WBSANDMINUTES. Any other text, including an empty cell, returns
				' SettingsIncludeDocumentsWrong with the raw cell text inserted at {0}.
				If UCase(command) = UCase("IncludeDocuments") Then
					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "WBS" Then
						ds.IncudeDocuments = IncludeDocumentsValues.Wbs
						Continue For
					End If

					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "MINUTES" Then
						ds.IncudeDocuments = IncludeDocumentsValues.Minutes
						Continue For
					End If

					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "WBSANDMINUTES" Then
						ds.IncudeDocuments = IncludeDocumentsValues.WbsAndMinutes
						Continue For
					End If

					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "NONE" Then
						ds.IncudeDocuments = IncludeDocumentsValues.None
						Continue For
					End If

					ProceedWithRun = String.Format(My.Resources.Resources.SettingsIncludeDocumentsWrong, GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))
					Exit Function
				End If
				' This follows the same pattern as IncludeDocuments. SELLINGPRICE, COST and NONE
				' map to the RequestedCalculation values, and anything else is an error quoting
				' the cell text.
				If UCase(command) = UCase("AccuratePrice") Then
					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "SELLINGPRICE" Then
						ds.MustHaveAccuratePrice = RequestedCalculation.SellingPrices
						Continue For
					End If

					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "COST" Then
						ds.MustHaveAccuratePrice = RequestedCalculation.Costs
						Continue For
					End If

					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "NONE" Then
						ds.MustHaveAccuratePrice = RequestedCalculation.None
						Continue For
					End If

					ProceedWithRun = String.Format(My.Resources.Resources.SettingsAccuratePriceWrong, GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))
					Exit Function
				End If

				' "NONE" and "NO" both map to IncludeMinutesValues.No. The value chosen here
				' controls whether a later Pattern for Minutes table is parsed at all.
				If UCase(command) = UCase("IncludeMinutes") Then
					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "ALL" Then
						ds.IncludeMinutes = IncludeMinutesValues.All
						Continue For
					End If

					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "GROUPS" Then
						ds.IncludeMinutes = IncludeMinutesValues.Groups
						Continue For
					End If

					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "NONE" Then
						ds.IncludeMinutes = IncludeMinutesValues.No
						Continue For
					End If
					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "NO" Then
						ds.IncludeMinutes = IncludeMinutesValues.No
						Continue For
					End If

					ProceedWithRun = String.Format(My.Resources.Resources.SettingsIncludeMinutesWrong, GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))
					Exit Function
				End If

				If UCase(command) = UCase("AppendixHeadings") Then
					' The default 2 is kept when the cell cannot be converted to Integer. For
					' example, "abc" throws in the implicit conversion, the empty Catch swallows
					' it, and the level stays 2.
					Dim tempInt As Integer = 2
					Try
						tempInt = UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1))))
					Catch
					End Try

					ds.AppendixHeadingsLevel = tempInt
					' The value is clamped into 1..9, so "0" becomes 1 and "12" becomes 9.
					' Out-of-range input is corrected, not reported.
					If ds.AppendixHeadingsLevel < 1 Then ds.AppendixHeadingsLevel = 1
					If ds.AppendixHeadingsLevel > 9 Then ds.AppendixHeadingsLevel = 9
					Continue For

				End If

				If UCase(command) = UCase("StartWithHeading") Then
					' Non-numeric text leaves the default 1, and the result is then clamped into
					' 1..6. For example, "8" is stored as 6.
					Dim tempInt As Integer = 1
					Try
						tempInt = UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1))))
					Catch
					End Try

					ds.StartWithHeading = tempInt
					If ds.StartWithHeading < 1 Then
						ds.StartWithHeading = 1
					ElseIf ds.StartWithHeading > 6 Then
						ds.StartWithHeading = 6
					End If
					Continue For

				End If

				If UCase(command) = UCase("MaxWidthOfRawImages") Then
					Dim tempInt As Integer = 0
					' Unlike the heading settings, invalid widths are errors. Text that does not
					' convert throws into the Catch, and numbers outside 50..25000 are rejected
					' explicitly. For example, "40" fails and "800" is stored.
					Try
						tempInt = UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1))))
						If tempInt < 50 Or tempInt > 25000 Then
							ProceedWithRun = My.Resources.Resources.WrongValueWidthOfRawImages
							Exit Function
						End If
					Catch
						ProceedWithRun = My.Resources.Resources.WrongValueWidthOfRawImages
						Exit Function
					End Try
					ds.MaxWidthOfRawImages = tempInt
					Continue For

				End If
				If UCase(command) = UCase("PicturesPathField") Then
					ds.PicturesPathField = Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))
					Continue For

				End If
				If UCase(command) = UCase("InsertWBSChapters") Then
					' A value that cannot be converted leaves 0 in InsertWBSChapters. No range
					' check is applied.
					Dim tempInt As Integer = 0
					Try
						tempInt = UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1))))
					Catch
					End Try
					ds.InsertWBSChapters = tempInt
					Continue For

				End If
				' Only the exact word YES (any case) gives True. Every other value, including an
				' empty cell, stores False. The same rule holds for the other Yes/No flags below.
				If UCase(command) = UCase("IncludeItems") Then
					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "YES" Then
						ds.IncludeItems = True
					Else
						ds.IncludeItems = False
					End If
					Continue For

				End If


				If UCase(command) = UCase("AddCRBeforeTable") Then
					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "YES" Then
						ds.AddCRBeforeTable = True
					Else
						ds.AddCRBeforeTable = False
					End If
					Continue For
				End If

				If UCase(command) = UCase("AddCRAfterTable") Then
					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "YES" Then
						ds.AddCRAfterTable = True
					Else
						ds.AddCRAfterTable = False
					End If
					Continue For
				End If

				If UCase(command) = UCase("AddCRAfterBranch") Then
					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "YES" Then
						ds.AddCRAfterBranch = True
					Else
						ds.AddCRAfterBranch = False
					End If
					Continue For
				End If

				If UCase(command) = UCase("AdaptTableOfContents") Then
					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "YES" Then
						ds.AdaptTableOfContents = True
					Else
						ds.AdaptTableOfContents = False
					End If
					Continue For
				End If
				If UCase(command) = UCase("AppendixTitleFieldWBS") Then
					ds.AppendixTitleFieldWBS = Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))
					Continue For

				End If
				If UCase(command) = UCase("AppendixPathFieldWBS") Then
					ds.AppendixPathFieldWBS = Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))
					Continue For

				End If
				If UCase(command) = UCase("AppendixTitleFieldMinutes") Then
					ds.AppendixTitleFieldMinutes = Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))
					Continue For

				End If
				If UCase(command) = UCase("AppendixPathFieldMinutes") Then
					ds.AppendixPathFieldMinutes = Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))
					Continue For

				End If
				If UCase(command) = UCase("AppendixText") Then
					ds.AppendixText = Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))
					Continue For

				End If
				If UCase(command) = UCase("AppendixTextInAppendixPage") Then
					ds.AppendixTextInAppendixPage = Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))
					Continue For

				End If

				' DESC and ASC choose the sort order. Any other text, including an empty cell,
				' turns sorting off.
				If UCase(command) = UCase("SortAppendixes") Then
					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "DESC" Then
						ds.WayToSortAppendixes = SortAppenixes.Descending
					ElseIf UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "ASC" Then
						ds.WayToSortAppendixes = SortAppenixes.Ascending
					Else
						ds.WayToSortAppendixes = SortAppenixes.No
					End If
					Continue For
				End If

				If UCase(command) = UCase("DoNotImportExistingStyles") Then
					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "YES" Then
						ds.DoNotImportExistingStyles = True
					Else
						ds.DoNotImportExistingStyles = False
					End If
					Continue For
				End If

				If UCase(command) = UCase("AddAppendixes") Then
					' "NO" stores 0, and a numeric value is stored as given, e.g. "3" gives 3.
					' Anything else, including an empty cell (IsNumeric of "" is False), stores
					' 1000.
					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "NO" Then
						ds.AddAppendixes = 0
					ElseIf IsNumeric(UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1))))) Then
						Dim tempInt As Integer = UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1))))
						ds.AddAppendixes = tempInt
					Else
						ds.AddAppendixes = 1000
					End If
					Continue For
				End If
				If UCase(command) = UCase("MustDuplicateAppendixes") Then
					' This branch only ever sets True. A value other than YES leaves whatever ds
					' already holds.
					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "YES" Then
						ds.MustDuplicateAppendixes = True
					End If
					Continue For
				End If

				' The command is recognised so it does not reach the unknown-command error, but no
				' setting is changed.
				If UCase(command) = UCase("MergeGlobalVariables") Then


					Continue For
				End If


				If UCase(command) = UCase("ExecuteMacro") Then
					ds.ExecuteMacro = Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))
					Continue For
				End If


				If UCase(command) = UCase("ProceedWithInsertionOfBookmarks") Then
					' LAST sets Last. FIRST or an empty cell leaves the current value untouched.
					' Any other text gives an error whose message is the command name prefixed to
					' the resource text, with the raw cell inserted at {0}.
					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "LAST" Then
						ds.ProceedWithInsertionOfBookmarks = ProceedWithBookmarks.Last
					ElseIf UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "FIRST" Or Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1))) = "" Then

					Else
						ProceedWithRun = String.Format("ProceedWithInsertionOfBookmarks " & My.Resources.Resources.OnlyFirstAndLastAreAccepted, GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))
						Exit Function
					End If
					Continue For
				End If

				If UCase(command) = UCase("ProceedWithRemovalOfBookmarks") Then
					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "LAST" Then
						ds.ProceedWithRemovalOfBookmarks = ProceedWithBookmarks.Last
					ElseIf UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "FIRST" Or Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1))) = "" Then

					Else
						ProceedWithRun = String.Format("ProceedWithRemovalOfBookmarks " & My.Resources.Resources.OnlyFirstAndLastAreAccepted, GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))
						Exit Function
					End If
					Continue For
				End If
				' This branch has no Continue For. Its ElseIf raises SettingsCommandWrong for
				' every other non-empty command that reached this point. Rows with an empty
				' command cell are skipped silently.
				If UCase(command) = UCase("IgnoreAllMissingFiles") Then
					If UCase(Trim(GetWholeTextInCell(SourceTable.Rows(i).Cells(1)))) = "YES" Then
						ds.IgnoreAllMissingFiles = True
					End If
				ElseIf UCase(command) <> "" Then
					ProceedWithRun = String.Format(My.Resources.Resources.SettingsCommandWrong, command)
					Exit Function
				End If
			Next
			' This is reached only when every settings row was accepted, because each error exits
			' the function first.
			SettingsFound = True

		ElseIf UCase(text) = UCase("Pattern for Minutes") Then
			' This flag is set before any validation, so even a rejected or skipped minutes
			' pattern blocks a later General Settings table.
			FoundTable = True

			' The border setting is reset even when the pattern is not parsed, so stale values
			' from earlier runs do not remain.
			ds.PatternMinutes.RemoveBorders = RemoveBorders.None
			' The table is parsed only when IncludeMinutes, as set by an earlier General Settings
			' table, is All or Groups. Otherwise it is accepted and ignored.
			If ds.IncludeMinutes = IncludeMinutesValues.All Or ds.IncludeMinutes = IncludeMinutesValues.Groups Then
				' Rows 0 to 2 hold the title, the parameters and the field names, so at least one
				' template row (index 3) must follow.
				If SourceTable.Rows.Count < 4 Then
					ProceedWithRun = My.Resources.Resources.WrongMinutesPattern
					Exit Function
				End If

				' The deep clone is trimmed of its first three rows, so the stored pattern holds
				' only the template rows and the source table stays unchanged.
				ds.PatternMinutes.Pattern = SourceTable.Clone(True)
				ds.PatternMinutes.Pattern.Rows.RemoveAt(0)
				ds.PatternMinutes.Pattern.Rows.RemoveAt(0)
				ds.PatternMinutes.Pattern.Rows.RemoveAt(0)
				ds.PatternMinutes.RedimFields(GetColumnCountOfLastRow(SourceTable))

				' The row count decides the template layout. With 4 rows there is only the body
				' row, with 5 there is a header and a body, and with 6 or more there is a header,
				' body rows and a total line.
				If SourceTable.Rows.Count = 4 Then
					ds.PatternMinutes.hasHeader = False
					ds.PatternMinutes.hasTotalLine = False
				ElseIf SourceTable.Rows.Count = 5 Then
					ds.PatternMinutes.hasHeader = True
					ds.PatternMinutes.hasTotalLine = False
				Else
					ds.PatternMinutes.hasHeader = True
					ds.PatternMinutes.hasTotalLine = True
				End If
				' Field names come from row 2, trimmed and uppercased. One is read per cell of the
				' last row, which RedimFields sized the array for.
				For l As Integer = 0 To GetColumnCountOfLastRow(SourceTable) - 1
					ds.PatternMinutes.Fields(l) = UCase(Trim(GetWholeTextInCell(SourceTable.Rows(2).Cells(l))))
				Next


				ds.PatternMinutes.RepeatHeaderRow = False
				ds.PatternMinutes.UnboldHeadOfGroups = False
				ds.PatternMinutes.DocumentsStayInTables = True

				' Row 1, cell 0 holds comma-separated KEY=VALUE pairs, e.g.
				' "RemoveBorders=InsideBoth, RepeatHeaderRow=Yes". Every piece is uppercased
				' before matching, so keys and values are case-insensitive.
				Dim Parameters() As String = Split(UCase(Trim(GetWholeTextInCell(SourceTable.Rows(1).Cells(0)))), ",")
				For i As Integer = 0 To Parameters.Length - 1
					Parameters(i) = Trim(UCase(Parameters(i)))
					If Left(Parameters(i), Len("RemoveBorders=")) = UCase("RemoveBorders=") Then
						' The value starts right after the key. The two appended spaces are
						' removed again by Trim, so a bare "RemoveBorders=" yields an empty value,
						' which maps to None like any unknown word.
						If UCase(Trim(Mid(Parameters(i) & "  ", Len("RemoveBorders=") + 1))) = "INSIDEVERTICAL" Then
							ds.PatternMinutes.RemoveBorders = RemoveBorders.InsideVertical
						ElseIf UCase(Trim(Mid(Parameters(i) & "  ", Len("RemoveBorders=") + 1))) = "INSIDEHORIZONTAL" Then
							ds.PatternMinutes.RemoveBorders = RemoveBorders.InsideHorizontal
						ElseIf UCase(Trim(Mid(Parameters(i) & "  ", Len("RemoveBorders=") + 1))) = "INSIDEBOTH" Then
							ds.PatternMinutes.RemoveBorders = RemoveBorders.InsideBoth
						ElseIf UCase(Trim(Mid(Parameters(i) & "  ", Len("RemoveBorders=") + 1))) = "ALL" Then
							ds.PatternMinutes.RemoveBorders = RemoveBorders.All
						ElseIf UCase(Trim(Mid(Parameters(i) & "  ", Len("RemoveBorders=") + 1))) = "NONE" Then
							ds.PatternMinutes.RemoveBorders = RemoveBorders.None
						Else
							ds.PatternMinutes.RemoveBorders = RemoveBorders.None
						End If
					End If
					If Left(Parameters(i), Len("UnBoldHeadOfGroups=")) = UCase("UnBoldHeadOfGroups=") Then
						If UCase(Trim(Mid(Parameters(i) & "  ", Len("UnBoldHeadOfGroups=") + 1))) = "YES" Then
							ds.PatternMinutes.UnboldHeadOfGroups = True
						Else
							ds.PatternMinutes.UnboldHeadOfGroups = False
						End If
					End If
					If Left(Parameters(i), Len("RepeatHeaderRow=")) = UCase("RepeatHeaderRow=") Then
						If UCase(Trim(Mid(Parameters(i) & "  ", Len("RepeatHeaderRow=") + 1))) = "YES" Then
							ds.PatternMinutes.RepeatHeaderRow = True
						Else
							ds.PatternMinutes.RepeatHeaderRow = False
						End If
					End If
					' This uses the same 50..25000 range as the general MaxWidthOfRawImages
					' setting, but it is stored on the minutes pattern. A value that cannot be
					' converted throws into the Catch and gives the same error.
					If Left(Trim(Parameters(i)), Len("MaxWidthOfRawImages=")) = UCase("MaxWidthOfRawImages=") Then

						Try
							ds.PatternMinutes.MaxWidthOfRawImages = Trim(Mid(Parameters(i) & "  ", Len("MaxWidthOfRawImages=") + 1))
							If ds.PatternMinutes.MaxWidthOfRawImages < 50 Or ds.PatternMinutes.MaxWidthOfRawImages > 25000 Then
								ProceedWithRun = My.Resources.Resources.WrongValueWidthOfRawImages
								Exit Function
							End If
						Catch
							ProceedWithRun = My.Resources.Resources.WrongValueWidthOfRawImages
							Exit Function
						End Try
					End If

					If Left(Parameters(i), Len("DocumentsStayInTables=")) = UCase("DocumentsStayInTables=") Then
						If UCase(Trim(Mid(Parameters(i) & "  ", Len("DocumentsStayInTables=") + 1))) = "YES" Then
							ds.PatternMinutes.DocumentsStayInTables = True
						Else
							ds.PatternMinutes.DocumentsStayInTables = False
						End If
					End If

					' The value must be "start-end" with both parts non-zero integers. For
					' example, "5-2" is swapped to start 2 and end 5. "0-3", "a-3" (the conversion
					' fails and leaves 0) or "3" without a dash return
					' SyntaxForMergeColumnIsWrong.
					If Left(Parameters(i), Len("MergeColumns=")) = UCase("MergeColumns=") Then
						Dim temp As String = UCase(Trim(Mid(Parameters(i) & "  ", Len("MergeColumns=") + 1))).Trim
						Dim iPosition As Integer = InStr(temp, "-")
						If iPosition > 0 Then
							Dim tempStart As String = Left(temp, iPosition - 1).Trim
							Dim tempEnd As String = Mid(temp, iPosition + 1).Trim
							Dim tempStartn As Integer = 0
							Dim tempEndn As Integer = 0
							Try
								tempStartn = tempStart
								tempEndn = tempEnd
							Catch
							End Try
							If tempStartn = 0 Or tempEndn = 0 Then
								ProceedWithRun = My.Resources.Resources.SyntaxForMergeColumnIsWrong
								Exit Function
							End If
							If tempStartn > tempEndn Then
								Dim empiler As Integer = tempStartn
								tempStartn = tempEndn
								tempEndn = empiler
							End If

							ds.PatternMinutes.StartMergeColumn = tempStartn
							ds.PatternMinutes.EndMergeColumn = tempEndn
						Else
							ProceedWithRun = My.Resources.Resources.SyntaxForMergeColumnIsWrong
							Exit Function
						End If
					End If

				Next
			End If


		ElseIf UCase(text) = UCase("Remove Bookmarks") Then

			' nb counts the accepted rows and is also the index of the next free slot in
			' BmkRemoveArray, which is cleared first so entries from an earlier table are dropped.
			Dim nb As Integer = 0
			ds.BmkRemoveArray = Nothing
			' Exactly three columns are required: variable name, variable value and bookmark name.
			' Any other width returns WrongRemoveBookmarkPattern.
			If GetColumnCountOfLastRow(SourceTable) = 3 Then
				If SourceTable.Rows.Count < 3 Then
					ProceedWithRun = My.Resources.Resources.WrongRemoveBookmarkPattern
					Exit Function
				End If
				For i As Integer = 2 To SourceTable.Rows.Count - 1
					Dim row As TableRow = SourceTable.Rows(i)
					Dim var As String = UCase(Trim(GetWholeTextInCell(row.Cells(0))))
					Dim val As String = UCase(Trim(GetWholeTextInCell(row.Cells(1))))
					Dim bmk As String = UCase(Trim(GetWholeTextInCell(row.Cells(2))))
					' A row is kept only when all three cells are non-empty after trimming.
					' Partially filled rows are skipped without an error.
					If var <> "" And val <> "" And bmk <> "" Then
						' The array grows to nb+1 entries before slot nb is filled. For example,
						' the first kept row resizes to 1 and writes index 0.
						ds.RedimShowHideArray(nb + 1)
						ds.BmkRemoveArray(nb).VariableName = var
						ds.BmkRemoveArray(nb).VariableValue = val
						ds.BmkRemoveArray(nb).BookmarkName = bmk
						nb = nb + 1
					End If
				Next
			Else
				ProceedWithRun = My.Resources.Resources.WrongRemoveBookmarkPattern
				Exit Function
			End If

		ElseIf UCase(text) = UCase("Insert Bookmarks") Then
			' This works like Remove Bookmarks but uses four columns, the fourth being a file
			' name. Every value is uppercased, including the file path.
			Dim nb As Integer = 0
			ds.BmkInsertArray = Nothing
			If GetColumnCountOfLastRow(SourceTable) = 4 Then
				' Unlike the removal list, a table with no data rows here returns success without
				' storing anything.
				If SourceTable.Rows.Count < 3 Then Return ""
				For i As Integer = 2 To SourceTable.Rows.Count - 1
					Dim row As TableRow = SourceTable.Rows(i)
					Dim var As String = UCase(Trim(GetWholeTextInCell(row.Cells(0))))
					Dim val As String = UCase(Trim(GetWholeTextInCell(row.Cells(1))))
					Dim bmk As String = UCase(Trim(GetWholeTextInCell(row.Cells(2))))
					Dim file As String = UCase(Trim(GetWholeTextInCell(row.Cells(3))))

					If var <> "" And val <> "" And bmk <> "" And file <> "" Then
						ds.RedimBmkInsertArray(nb + 1)
						ds.BmkInsertArray(nb).VariableName = var
						ds.BmkInsertArray(nb).VariableValue = val
						ds.BmkInsertArray(nb).BookmarkName = bmk
						ds.BmkInsertArray(nb).FullFileName = file
						nb = nb + 1
					End If
				Next
			Else
				ProceedWithRun = My.Resources.Resources.WrongInsertBookmarkPattern
				Exit Function
			End If


		ElseIf UCase(text) = UCase("Source Workbooks") Then

			Dim nb As Integer = 0
			ds.SourceWorkbooksArray = Nothing
			' A five-column table has no condition columns. A seven-column table puts a variable
			' name and value in columns 0 and 1, and ColumnOffset 2 shifts the other five reads to
			' the right.
			If GetColumnCountOfLastRow(SourceTable) = 5 Or GetColumnCountOfLastRow(SourceTable) = 7 Then
				Dim ColumnOffset As Integer = 0
				If GetColumnCountOfLastRow(SourceTable) = 5 Then
					ColumnOffset = 0
				ElseIf GetColumnCountOfLastRow(SourceTable) = 7 Then
					ColumnOffset = 2
				End If


				' A table without data rows is accepted silently and leaves SourceWorkbooksArray
				' as Nothing.
				If SourceTable.Rows.Count < 3 Then
					Return ""
				End If
				For i As Integer = 2 To SourceTable.Rows.Count - 1
					Dim row As TableRow = SourceTable.Rows(i)
					Dim RawPricesType As String = UCase(Trim(GetWholeTextInCell(row.Cells(0 + ColumnOffset))))
					Dim Name As String = UCase(Trim(GetWholeTextInCell(row.Cells(1 + ColumnOffset))))
					Dim Bookmark As String = UCase(Trim(GetWholeTextInCell(row.Cells(2 + ColumnOffset))))
					Dim FitToPage As String = UCase(Trim(GetWholeTextInCell(row.Cells(3 + ColumnOffset))))
					Dim AdjustRowHeight As String = UCase(Trim(GetWholeTextInCell(row.Cells(4 + ColumnOffset))))
					Dim VariableName As String = ""
					Dim VariableValue As String = ""
					If ColumnOffset = 2 Then
						VariableName = UCase(Trim(GetWholeTextInCell(row.Cells(0))))
						VariableValue = UCase(Trim(GetWholeTextInCell(row.Cells(1))))
					End If

					' Only the type, name and bookmark cells decide whether a row is kept. The fit
					' and row-height cells may be empty and then count as False.
					If RawPricesType <> "" And Name <> "" And Bookmark <> "" Then
						ds.RedimSourceWorkbooksArray(nb + 1)
						ds.SourceWorkbooksArray(nb).VariableName = ""
						ds.SourceWorkbooksArray(nb).VariableValue = ""
						' Any type other than OVERHEAD is stored as BOQ, so an unknown word is not
						' rejected.
						If RawPricesType <> "OVERHEAD" Then RawPricesType = "BOQ"
						ds.SourceWorkbooksArray(nb).Workbook = RawPricesType
						ds.SourceWorkbooksArray(nb).Name = Name
						ds.SourceWorkbooksArray(nb).BookmarkName = Bookmark
						If FitToPage <> "YES" Then
							ds.SourceWorkbooksArray(nb).FitToPage = False
						Else
							ds.SourceWorkbooksArray(nb).FitToPage = True
						End If
						If AdjustRowHeight <> "YES" Then
							ds.SourceWorkbooksArray(nb).AdjustRowHeight = False
						Else
							ds.SourceWorkbooksArray(nb).AdjustRowHeight = True
						End If
						ds.SourceWorkbooksArray(nb).VariableName = VariableName
						ds.SourceWorkbooksArray(nb).VariableValue = VariableValue

						nb = nb + 1
					End If
				Next
			Else
				ProceedWithRun = My.Resources.Resources.WrongSourceWorkbookPattern
				Exit Function
			End If

		ElseIf UCase(text) = UCase("Pattern for WBS") Or UCase(text) = UCase("Pattern for WBS with Minutes") Then
			' This is set before the row-count check, as in the minutes branch.
			FoundTable = True
			Dim WBSWithMinutes As Boolean = False
			' A plain WBS pattern needs 4 to 6 rows. The version with minutes adds one row of
			' minutes fields at index 3 and needs 6 to 8. The extra rows decide header and total
			' as in the minutes pattern.
			Dim MinimumRows As Integer = 4
			Dim MaximumRows As Integer = 6
			If UCase(text) = UCase("Pattern for WBS with Minutes") Then
				WBSWithMinutes = True
				MinimumRows = 6
				MaximumRows = 8
			End If
			If SourceTable.Rows.Count < MinimumRows Or SourceTable.Rows.Count > MaximumRows Then
				ProceedWithRun = My.Resources.Resources.WrongWBSPattern
				Exit Function
			End If
			' Each WBS table adds a new entry. NbOfPatternWBS counts the entries, so the one being
			' filled sits at index NbOfPatternWBS - 1.
			NbOfPatternWBS += 1
			ds.RedimPatternWBS(NbOfPatternWBS)
			ds.PatternWBS(NbOfPatternWBS - 1).ResetAll()
			ds.PatternWBS(NbOfPatternWBS - 1).RemoveBorders = RemoveBorders.None
			ds.PatternWBS(NbOfPatternWBS - 1).Pattern = SourceTable.Clone(True)
			' Three leading rows are removed from the clone, and a fourth one (the minutes-field
			' row) when minutes are included, so only template rows remain.
			ds.PatternWBS(NbOfPatternWBS - 1).Pattern.Rows.RemoveAt(0)
			ds.PatternWBS(NbOfPatternWBS - 1).Pattern.Rows.RemoveAt(0)
			ds.PatternWBS(NbOfPatternWBS - 1).Pattern.Rows.RemoveAt(0)
			If WBSWithMinutes = True Then
				ds.PatternWBS(NbOfPatternWBS - 1).Pattern.Rows.RemoveAt(0)
			End If
			ds.PatternWBS(NbOfPatternWBS - 1).RedimFields(GetColumnCountOfLastRow(SourceTable))
			ds.PatternWBS(NbOfPatternWBS - 1).BookmarkName = ""
			' These are the defaults for the new entry. IndentationLevel and HeightOfSeparators
			' start at 8, Area starts as Core and IncudeDocuments as None. The parameters read
			' below can override them.
			ds.PatternWBS(NbOfPatternWBS - 1).IndentationLevel = 8
			ds.PatternWBS(NbOfPatternWBS - 1).Area = AreaOfWBS.Core
			ds.PatternWBS(NbOfPatternWBS - 1).HeightOfSeparators = 8
			ds.PatternWBS(NbOfPatternWBS - 1).IncudeDocuments = IncludeDocumentsValues.None
			ds.PatternWBS(NbOfPatternWBS - 1).ContainsMinutes = False
			If WBSWithMinutes = True Then
				ds.PatternWBS(NbOfPatternWBS - 1).ContainsMinutes = True
			End If

			' The layout comes from the offset above MinimumRows. For example, a WBS with minutes
			' and 7 rows has a header and no total line, while 8 rows have both.
			If SourceTable.Rows.Count = MinimumRows Then
				ds.PatternWBS(NbOfPatternWBS - 1).hasHeader = False
				ds.PatternWBS(NbOfPatternWBS - 1).hasTotalLine = False
			ElseIf SourceTable.Rows.Count = MinimumRows + 1 Then
				ds.PatternWBS(NbOfPatternWBS - 1).hasHeader = True
				ds.PatternWBS(NbOfPatternWBS - 1).hasTotalLine = False
			Else
				ds.PatternWBS(NbOfPatternWBS - 1).hasHeader = True
				ds.PatternWBS(NbOfPatternWBS - 1).hasTotalLine = True
			End If

			' Field names come from row 2. Unlike the minutes pattern, they keep their original
			' case.
			For i As Integer = 0 To GetColumnCountOfLastRow(SourceTable) - 1
				ds.PatternWBS(NbOfPatternWBS - 1).Fields(i) = Trim(GetWholeTextInCell(SourceTable.Rows(2).Cells(i)))
			Next

			If WBSWithMinutes = True Then
				'test if pbs has totalisation line
				Dim oRowHeadGroup As TableRow = Nothing
				' The group-head template row is the last template row, or the one before it when
				' the last row is the total line.
				If ds.PatternWBS(NbOfPatternWBS - 1).hasTotalLine = True Then
					oRowHeadGroup = ds.PatternWBS(NbOfPatternWBS - 1).Pattern.Rows(ds.PatternWBS(NbOfPatternWBS - 1).Pattern.Rows.Count - 2)
				Else
					oRowHeadGroup = ds.PatternWBS(NbOfPatternWBS - 1).Pattern.Rows(ds.PatternWBS(NbOfPatternWBS - 1).Pattern.Rows.Count - 1)
				End If
				For myColumn As Integer = 0 To GetColumnCountOfLastRow(ds.PatternWBS(NbOfPatternWBS - 1).Pattern) - 1
					' Row 3 of the source table holds the minutes field for each column. A
					' "{Total_Sorting_Key}" marker is cut off together with everything after it
					' and flags that column for a total by family. For example,
					' "Qty{Total_Sorting_Key}" keeps "Qty".
					Dim tempString As String = GetWholeTextInCell(SourceTable.Rows(3).Cells(myColumn))
					If InStr(tempString, "{Total_Sorting_Key}") > 0 Then
						tempString = Left(tempString, InStr(tempString, "{Total_Sorting_Key}") - 1)
						ds.PatternWBS(NbOfPatternWBS - 1).NeedATotalByFamily(myColumn) = True
					End If
					ds.PatternWBS(NbOfPatternWBS - 1).FieldsOfMinutesOfWBS(myColumn) = tempString
					' The group-head cell text is read with carriage returns, line feeds and tabs
					' removed, then trimmed, before it is interpreted.
					tempString = GetWholeTextInCell(oRowHeadGroup.Cells(myColumn))
					tempString = ClGemBoxInAPI.RemoveChar13and10and9(tempString)
					tempString = Trim(tempString)
					ds.PatternWBS(NbOfPatternWBS - 1).ShowAsTotalFieldOfMinutesOfWBS(myColumn) = False
					ds.PatternWBS(NbOfPatternWBS - 1).SpecialTextFieldOfMinutesOfWBS(myColumn) = ""
					ds.PatternWBS(NbOfPatternWBS - 1).SpecialTextTotalFieldOfMinutesOfWBS(myColumn) = ""
					ds.PatternWBS(NbOfPatternWBS - 1).SpecialTextTotalFieldOfFamilies(myColumn) = ""
					' A cell that holds only {MoveToTotal} flags the column to be shown as a
					' total. Any other text is stored as special text, and it is split further
					' when it contains backslashes.
					If UCase(tempString) = UCase("{MoveToTotal}") Then
						ds.PatternWBS(NbOfPatternWBS - 1).ShowAsTotalFieldOfMinutesOfWBS(myColumn) = True
					Else
						ds.PatternWBS(NbOfPatternWBS - 1).SpecialTextFieldOfMinutesOfWBS(myColumn) = tempString

						' Backslashes split the text into up to three parts. "A\B\C" gives special
						' text A, minutes total text B and families total text C. "A\B" gives only
						' the first two. Space(10) keeps Left and Mid within the string while Trim
						' removes the padding.
						If InStr(tempString, "\") > 0 Then
							ds.PatternWBS(NbOfPatternWBS - 1).SpecialTextFieldOfMinutesOfWBS(myColumn) = Trim(Left(tempString & Space(10), InStr(tempString, "\") - 1))
							Dim tempString2 As String = Trim(Mid(tempString & Space(10), InStr(tempString, "\") + 1))
							If InStr(tempString2, "\") > 0 Then
								ds.PatternWBS(NbOfPatternWBS - 1).SpecialTextTotalFieldOfMinutesOfWBS(myColumn) = Trim(Left(tempString2 & Space(10), InStr(tempString2, "\") - 1))
								ds.PatternWBS(NbOfPatternWBS - 1).SpecialTextTotalFieldOfFamilies(myColumn) = Trim(Mid(tempString2 & Space(10), InStr(tempString2, "\") + 1))
							Else
								ds.PatternWBS(NbOfPatternWBS - 1).SpecialTextTotalFieldOfMinutesOfWBS(myColumn) = tempString2
							End If
						End If
					End If
				Next
			End If

			' Parameters are read from row 1, cell 0 as comma-separated KEY=VALUE pairs. An empty
			' cell still gives one empty element, so the loop runs at least once.
			Dim text2 As String = Trim(GetWholeTextInCell(SourceTable.Rows(1).Cells(0)))
			Dim Parameters() As String = Split(text2, ",")
			' This second copy keeps the original case. SortByKey and SortFields take their values
			' from it so field names are not uppercased, while every other key and value is
			' matched in uppercase.
			Dim ParametersNotUppercase() As String = Split(text2, ",")
			Dim aF As String = UCase(text2)
			For i As Integer = 0 To Parameters.Length - 1
				ParametersNotUppercase(i) = Trim(Parameters(i))
				Parameters(i) = Trim(UCase(Parameters(i)))
				If Left(Parameters(i), Len("BookmarkName=")) = UCase("BookmarkName=") Then
					' The bookmark name is stored uppercased because it comes from the uppercased
					' array.
					ds.PatternWBS(NbOfPatternWBS - 1).BookmarkName = Trim(Mid(Parameters(i) & "  ", Len("BookmarkName=") + 1))
				End If

				' Patterns with minutes always keep indentation 8. An IndentationLevel parameter
				' is read only for plain WBS patterns, and text that cannot be converted returns
				' WrongIndentation.
				If WBSWithMinutes = True Then
					ds.PatternWBS(NbOfPatternWBS - 1).IndentationLevel = 8
				Else

					If Left(Trim(Parameters(i)), Len("IndentationLevel=")) = UCase("IndentationLevel=") Then
						Try
							ds.PatternWBS(NbOfPatternWBS - 1).IndentationLevel = Trim(Mid(Parameters(i) & "  ", Len("IndentationLevel=") + 1))
						Catch
							ProceedWithRun = My.Resources.Resources.WrongIndentation
							Exit Function
						End Try
					End If
				End If
				If WBSWithMinutes = True Then
					If Left(Parameters(i), Len("SortByKey=")) = UCase("SortByKey=") Then
						Dim temp As String = Trim(Mid(ParametersNotUppercase(i) & "  ", Len("SortByKey=") + 1))
						ds.PatternWBS(NbOfPatternWBS - 1).SortByKeyField = temp
					End If
					If Left(Parameters(i), Len("ShowSortingTotals=")) = UCase("ShowSortingTotals=") Then
						If UCase(Trim(Mid(Parameters(i) & "  ", Len("ShowSortingTotals=") + 1))) = "YES" Then
							ds.PatternWBS(NbOfPatternWBS - 1).ShowSortingTotals = True
						End If
					End If
					If Left(Parameters(i), Len("IgnoreEmptyRows=")) = UCase("IgnoreEmptyRows=") Then
						If UCase(Trim(Mid(Parameters(i) & "  ", Len("IgnoreEmptyRows=") + 1))) = "YES" Then
							ds.PatternWBS(NbOfPatternWBS - 1).IgnoreEmptyRows = True
						End If
					End If
					If Left(Parameters(i), Len("MergeDoubloons=")) = UCase("MergeDoubloons=") Then
						If UCase(Trim(Mid(Parameters(i) & "  ", Len("MergeDoubloons=") + 1))) = "YES" Then
							ds.PatternWBS(NbOfPatternWBS - 1).MergeDoubloons = True
						End If
					End If

					' A trailing " ASC" or " DESC" is stripped and sets the direction. For
					' example, "Price DESC" stores "Price" and sets descending. Without either
					' suffix the whole text is stored and the direction is left as it was.
					If Left(Parameters(i), Len("SortFields=")) = UCase("SortFields=") Then
						Dim temp As String = Trim(Mid(ParametersNotUppercase(i) & "  ", Len("SortFields=") + 1))
						If UCase(Right(temp, 4)) = " ASC" Then
							temp = Trim(Left(temp, Len(temp) - 4))
							ds.PatternWBS(NbOfPatternWBS - 1).SortFieldsDescending = False
						ElseIf UCase(Right(temp, 5)) = " DESC" Then
							temp = Trim(Left(temp, Len(temp) - 5))
							ds.PatternWBS(NbOfPatternWBS - 1).SortFieldsDescending = True
						End If
						ds.PatternWBS(NbOfPatternWBS - 1).SortFields = temp
					End If
				End If

				' The ElseIf never hides the second key, because "INHERITFORMATSB..." differs from
				' "INHERITFORMATS=" in its 15th character.
				If Left(Parameters(i), Len("InheritFormats=")) = UCase("InheritFormats=") Then
					If UCase(Trim(Mid(Parameters(i) & "  ", Len("InheritFormats=") + 1))) = "YES" Then
						ds.PatternWBS(NbOfPatternWBS - 1).InheritFormats = True
					Else
						ds.PatternWBS(NbOfPatternWBS - 1).InheritFormats = False
					End If
				ElseIf Left(Parameters(i), Len("InheritFormatsButAlignment=")) = UCase("InheritFormatsButAlignment=") Then
					If UCase(Trim(Mid(Parameters(i) & "  ", Len("InheritFormatsButAlignment=") + 1))) = "YES" Then
						ds.PatternWBS(NbOfPatternWBS - 1).InheritFormatsButAlignment = True
					Else
						ds.PatternWBS(NbOfPatternWBS - 1).InheritFormatsButAlignment = False
					End If
				End If
				' This runs after every parameter, so a pattern with minutes always ends with at
				' least one of the two inherit flags True. Even an explicit "InheritFormats=No" is
				' turned back to True when the other flag is False.
				If WBSWithMinutes = True Then
					If ds.PatternWBS(NbOfPatternWBS - 1).InheritFormats = False And ds.PatternWBS(NbOfPatternWBS - 1).InheritFormatsButAlignment = False Then ds.PatternWBS(NbOfPatternWBS - 1).InheritFormats = True
				End If

				' Heights must lie in 0..100. An out-of-range number gives
				' WrongValueBlankRowHeight, while text that cannot be converted gives the
				' different CheckValueBlankRowHeight message.
				If Left(Trim(Parameters(i)), Len("ForceAllBlankRowsToHeight=")) = UCase("ForceAllBlankRowsToHeight=") Then
					Try
						ds.PatternWBS(NbOfPatternWBS - 1).ForceAllBlankRowsToHeight = Trim(Mid(Parameters(i) & "  ", Len("ForceAllBlankRowsToHeight=") + 1))
						If ds.PatternWBS(NbOfPatternWBS - 1).ForceAllBlankRowsToHeight < 0 Or ds.PatternWBS(NbOfPatternWBS - 1).ForceAllBlankRowsToHeight > 100 Then
							ProceedWithRun = My.Resources.Resources.WrongValueBlankRowHeight
							Exit Function
						End If
					Catch
						ProceedWithRun = My.Resources.Resources.CheckValueBlankRowHeight
						Exit Function
					End Try
				End If

				' This applies the same 50..25000 width rule as the settings table, stored per WBS
				' pattern.
				If Left(Trim(Parameters(i)), Len("MaxWidthOfRawImages=")) = UCase("MaxWidthOfRawImages=") Then
					Try
						ds.PatternWBS(NbOfPatternWBS - 1).MaxWidthOfRawImages = Trim(Mid(Parameters(i) & "  ", Len("MaxWidthOfRawImages=") + 1))
						If ds.PatternWBS(NbOfPatternWBS - 1).MaxWidthOfRawImages < 50 Or ds.PatternWBS(NbOfPatternWBS - 1).MaxWidthOfRawImages > 25000 Then
							ProceedWithRun = My.Resources.Resources.WrongValueWidthOfRawImages
							Exit Function
						End If
					Catch
						ProceedWithRun = My.Resources.Resources.WrongValueWidthOfRawImages
						Exit Function
					End Try
				End If

				If Left(Trim(Parameters(i)), Len("IgnoreMissingBookmark=")) = UCase("IgnoreMissingBookmark=") Then
					If UCase(Trim(Mid(Parameters(i) & "  ", Len("IgnoreMissingBookmark=") + 1))) = "YES" Then
						ds.PatternWBS(NbOfPatternWBS - 1).IgnoreMissingBookmark = True
					Else
						ds.PatternWBS(NbOfPatternWBS - 1).IgnoreMissingBookmark = False
					End If
				End If
				If Left(Trim(Parameters(i)), Len("RemoveTitleRows=")) = UCase("RemoveTitleRows=") Then
					If UCase(Trim(Mid(Parameters(i) & "  ", Len("RemoveTitleRows=") + 1))) = "YES" Then
						ds.PatternWBS(NbOfPatternWBS - 1).RemoveTitleRows = True
					Else
						ds.PatternWBS(NbOfPatternWBS - 1).RemoveTitleRows = False
					End If
				End If
				' OPTIONS is refused when the template has a total line. Any value other than
				' OPTIONS or CORE returns PatternWBSAreaWrong with the raw value text inserted.
				If Left(Parameters(i), Len("Area=")) = UCase("Area=") Then
					If UCase(Trim(Mid(Parameters(i) & "  ", Len("Area=") + 1))) = "OPTIONS" Then
						ds.PatternWBS(NbOfPatternWBS - 1).Area = AreaOfWBS.Options
						If ds.PatternWBS(NbOfPatternWBS - 1).hasTotalLine = True Then
							ProceedWithRun = My.Resources.Resources.WbsHasWrongTotals
							Exit Function
						End If
					ElseIf UCase(Trim(Mid(Parameters(i) & "  ", Len("Area=") + 1))) = "CORE" Then
						ds.PatternWBS(NbOfPatternWBS - 1).Area = AreaOfWBS.Core
					Else
						ProceedWithRun = String.Format(My.Resources.Resources.PatternWBSAreaWrong, Mid(Parameters(i) & "  ", Len("Area=") + 1))
						Exit Function
					End If
				End If

				' All parameters are scanned for RemoveBorders on every pass of the outer loop.
				' The result is always decided by the last RemoveBorders pair in the list, and
				' unknown values fall back to None.
				For j As Integer = 0 To Parameters.Length - 1
					Parameters(j) = Trim(Parameters(j))
					If Left(Trim(Parameters(j)), Len("RemoveBorders=")) = UCase("RemoveBorders=") Then
						If UCase(Trim(Mid(Parameters(j) & "  ", Len("RemoveBorders=") + 1))) = "INSIDEVERTICAL" Then
							ds.PatternWBS(NbOfPatternWBS - 1).RemoveBorders = RemoveBorders.InsideVertical
						ElseIf UCase(Trim(Mid(Parameters(j) & "  ", Len("RemoveBorders=") + 1))) = "INSIDEHORIZONTAL" Then
							ds.PatternWBS(NbOfPatternWBS - 1).RemoveBorders = RemoveBorders.InsideHorizontal
						ElseIf UCase(Trim(Mid(Parameters(j) & "  ", Len("RemoveBorders=") + 1))) = "INSIDEBOTH" Then
							ds.PatternWBS(NbOfPatternWBS - 1).RemoveBorders = RemoveBorders.InsideBoth
						ElseIf UCase(Trim(Mid(Parameters(j) & "  ", Len("RemoveBorders=") + 1))) = "ALL" Then
							ds.PatternWBS(NbOfPatternWBS - 1).RemoveBorders = RemoveBorders.All
						ElseIf UCase(Trim(Mid(Parameters(j) & "  ", Len("RemoveBorders=") + 1))) = "NONE" Then
							ds.PatternWBS(NbOfPatternWBS - 1).RemoveBorders = RemoveBorders.None
						Else
							ds.PatternWBS(NbOfPatternWBS - 1).RemoveBorders = RemoveBorders.None
						End If
					End If
				Next
				If Left(Parameters(i), Len("HeightOfSeparators=")) = UCase("HeightOfSeparators=") Then
					' A value that cannot be converted keeps 8, and values outside 0..100 are
					' reset to 8 instead of clamped. For example, "150" becomes 8 and "20" stays
					' 20.
					Dim temp As Integer = 8
					Try
						temp = UCase(Trim(Mid(Parameters(i) & "  ", Len("HeightOfSeparators=") + 1)))
					Catch
					End Try
					ds.PatternWBS(NbOfPatternWBS - 1).HeightOfSeparators = temp
					If ds.PatternWBS(NbOfPatternWBS - 1).HeightOfSeparators < 0 Then
						ds.PatternWBS(NbOfPatternWBS - 1).HeightOfSeparators = 8
					ElseIf ds.PatternWBS(NbOfPatternWBS - 1).HeightOfSeparators > 100 Then
						ds.PatternWBS(NbOfPatternWBS - 1).HeightOfSeparators = 8
					End If
				End If
				' This is the per-pattern version of the IncludeDocuments setting. Unknown values
				' are errors, with the untrimmed value text quoted in the message.
				If Left(Parameters(i), Len("IncludeDocuments=")) = UCase("IncludeDocuments=") Then
					Dim temp As String = UCase(Trim(Mid(Parameters(i) & "  ", Len("IncludeDocuments=") + 1)))
					If temp = "WBS" Then
						ds.PatternWBS(NbOfPatternWBS - 1).IncudeDocuments = IncludeDocumentsValues.Wbs
					ElseIf temp = "MINUTES" Then
						ds.PatternWBS(NbOfPatternWBS - 1).IncudeDocuments = IncludeDocumentsValues.Minutes
					ElseIf temp = "WBSANDMINUTES" Then
						ds.PatternWBS(NbOfPatternWBS - 1).IncudeDocuments = IncludeDocumentsValues.WbsAndMinutes
					ElseIf temp = "NONE" Then
						ds.PatternWBS(NbOfPatternWBS - 1).IncudeDocuments = IncludeDocumentsValues.None
					Else
						ProceedWithRun = String.Format(My.Resources.Resources.PatternWBSIncludeDocumentsWrong, Mid(Parameters(i) & "  ", Len("IncludeDocuments=") + 1))
						Exit Function
					End If
				End If

				' Only YES changes this flag, to True. Other values leave it as ResetAll set it.
				If Left(Parameters(i), Len("IncludeOnlyDocuments=")) = UCase("IncludeOnlyDocuments=") Then
					If UCase(Trim(Mid(Parameters(i) & "  ", Len("IncludeOnlyDocuments=") + 1)).ToUpper.Trim) = "YES" Then
						ds.PatternWBS(NbOfPatternWBS - 1).IncludeOnlyDocuments = True
					End If
				End If

				If Left(Parameters(i), Len("UnBoldHeadOfGroups=")) = UCase("UnBoldHeadOfGroups=") Then
					Dim tempst As String = UCase(Trim(Mid(Parameters(i) & "  ", Len("UnBoldHeadOfGroups=") + 1)))
					If tempst = "YES" Then
						ds.PatternWBS(NbOfPatternWBS - 1).UnboldHeadOfGroups = True
					Else
						ds.PatternWBS(NbOfPatternWBS - 1).UnboldHeadOfGroups = False
					End If
				End If
				' The value has three outcomes: YES collapses groups, NO expands them, and any
				' other value follows the main settings.
				If Left(Parameters(i), Len("CollapseGroups=")) = UCase("CollapseGroups=") Then
					Dim tempst As String = UCase(Trim(Mid(Parameters(i) & "  ", Len("CollapseGroups=") + 1)))
					If tempst = "YES" Then
						ds.PatternWBS(NbOfPatternWBS - 1).ExpandGroups = ShouldExpandGroups.CollapseGroups
					ElseIf tempst = "NO" Then
						ds.PatternWBS(NbOfPatternWBS - 1).ExpandGroups = ShouldExpandGroups.ExpandGroups
					Else
						ds.PatternWBS(NbOfPatternWBS - 1).ExpandGroups = ShouldExpandGroups.FollowMainSettings
					End If
				End If
				If Left(Parameters(i), Len("RepeatHeaderRow=")) = UCase("RepeatHeaderRow=") Then
					Dim tempst As String = UCase(Trim(Mid(Parameters(i) & "  ", Len("RepeatHeaderRow=") + 1)))
					If tempst = "YES" Then
						ds.PatternWBS(NbOfPatternWBS - 1).RepeatHeaderRow = True
					Else
						ds.PatternWBS(NbOfPatternWBS - 1).RepeatHeaderRow = False
					End If
				End If

				' This follows the same "start-end" rules as MergeColumns in the minutes pattern:
				' both numbers non-zero, swapped if reversed, and a dash required.
				If Left(Parameters(i), Len("MergeColumns=")) = UCase("MergeColumns=") Then
					Dim temp As String = UCase(Trim(Mid(Parameters(i) & "  ", Len("MergeColumns=") + 1))).Trim
					Dim iPosition As Integer = InStr(temp, "-")
					If iPosition > 0 Then
						Dim tempStart As String = Left(temp, iPosition - 1).Trim
						Dim tempEnd As String = Mid(temp, iPosition + 1).Trim
						Dim tempStartn As Integer = 0
						Dim tempEndn As Integer = 0
						Try
							tempStartn = tempStart
							tempEndn = tempEnd
						Catch
						End Try
						If tempStartn = 0 Or tempEndn = 0 Then
							ProceedWithRun = My.Resources.Resources.SyntaxForMergeColumnIsWrong
							Exit Function
						End If
						If tempStartn > tempEndn Then
							Dim empiler As Integer = tempStartn
							tempStartn = tempEndn
							tempEndn = empiler
						End If

						ds.PatternWBS(NbOfPatternWBS - 1).StartMergeColumn = tempStartn
						ds.PatternWBS(NbOfPatternWBS - 1).EndMergeColumn = tempEndn
					Else
						ProceedWithRun = My.Resources.Resources.SyntaxForMergeColumnIsWrong
						Exit Function
					End If
				End If
			Next

			' A WBS pattern is only accepted with a bookmark name. The check comes after all
			' parameters, so the BookmarkName pair may appear anywhere in the list.
			If Trim(ds.PatternWBS(NbOfPatternWBS - 1).BookmarkName) = "" Then
				ProceedWithRun = My.Resources.Resources.BookmarkNotSetInWBS
				Exit Function
			End If
		End If
		' Success, and also the result for headings that match no branch.
		Return ""
	End Function


End Class
End Namespace
