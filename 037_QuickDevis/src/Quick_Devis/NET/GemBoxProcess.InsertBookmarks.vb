' Replaces the contents of bookmarks in the GemBox document with external files, but only when a
' global variable matches the value configured for that bookmark. It also appends child documents
' or pictures as rows of a WBS table. ManageInsertBookmarks handles the bookmarks: for each
' matching entry it finds the bookmark's start and end paragraphs and deletes everything between
' the two markers. It then loads the configured file into the enclosing section at the start
' paragraph's position. InsertChildDocumentWBS and GetPictureFromFile share the class's `document`
' and `ds` state, and each call adds exactly one row, either content or error, to the cloned
' table.
Imports GemBox.Document
Imports GemBox.Document.Tables
Imports QDAPI

Namespace Quick_Devis.NET

	Partial Friend Class GemBoxProcess

		Private Function ManageInsertBookmarks() As String
			' With no entry array, nothing is done and an empty string reports success; the
			' progress bar is only started and stopped when the array has entries.
			If IsNothing(ds.BmkInsertArray) Then Return ""
			If ds.BmkInsertArray.Length > 0 Then
				QDAPI.clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.Resources.ManageInsertBmk, 100, True, False)
			End If

			Try
				For I = 0 To ds.BmkInsertArray.Length - 1

					'First we determine if the BMK is a conditionnal manageInsertBmk
					If Trim(ds.BmkInsertArray(I).BookmarkName) = "" Then Continue For
					Dim VariableName = Trim(ds.BmkInsertArray(I).VariableName)
					Dim VariableValue = Trim(ds.BmkInsertArray(I).VariableValue)
					With estimate.GlobalVars
						' An entry is processed only when both the variable name and the expected
						' value are non-blank and the global variable exists with an equal value,
						' compared case-insensitively; otherwise the entry is silently skipped.
						If VariableName <> "" And VariableValue <> "" Then
							Dim VariableFound As Boolean = False
							Dim valueOfVariable = CStr(GetValueFromGlobalVariable(ds.BmkInsertArray(I).VariableName, VariableFound))
							If VariableFound AndAlso ds.BmkInsertArray(I).VariableValue.ToUpper() = valueOfVariable.ToUpper() Then
								'We found a Global variable and the value of the variable is equal to ds.BmkInsertArray(I).VariableValue
								Dim OriginalBmkToFind = ClGemBoxInAPI.GetTrueBookmarkName((ds.BmkInsertArray(I).BookmarkName), BookmarkTable, document)
								Dim BmkToFind As String = ClGemBoxInAPI.GetTrueBookmarkName(OriginalBmkToFind, BookmarkTable, document)
								Dim StartParagrapheDuBmk As Paragraph
								Dim EndParagrapheDuBmk As Paragraph
								'we recuperate the paragraph of the bookmark
								Try
									' If the bookmark name is unknown, the indexer throws, and the
									' whole run ends here with an error string rather than
									' skipping to the next entry.
									StartParagrapheDuBmk = document.Bookmarks(BmkToFind).Start.Parent
									EndParagrapheDuBmk = document.Bookmarks(BmkToFind).End.Parent
								Catch

									QDAPI.clGuiWrapper.MainWaitingBar.StopAllProcesses()
									Return My.Resources.Resources.CantFindBmk & " " & BmkToFind
								End Try

								Dim IndexOfSectionOfStartParagrapheDuBmk As Integer = -1
								Dim ParentOfStartParagrapheDuBmk As Section = GetParentSection(StartParagrapheDuBmk,
																				 IndexOfSectionOfStartParagrapheDuBmk)

								Dim IndexOfSectionOfEndPargrapheDuBmk As Integer = -1
								Dim ParentOfEndParagrapheDuBmk As Section = GetParentSection(EndParagrapheDuBmk,
															 IndexOfSectionOfEndPargrapheDuBmk)
								' The start and end must lie in the same section with known block
								' indexes, because the deletion below walks a single section's
								' Blocks collection; otherwise the user is warned and the entry is
								' skipped.
								If (ParentOfStartParagrapheDuBmk IsNot ParentOfEndParagrapheDuBmk) Or
										IndexOfSectionOfStartParagrapheDuBmk = -1 Or
										IndexOfSectionOfEndPargrapheDuBmk = -1 Then
									MdlCommonQDV.MsgBox(My.Resources.Resources.BookmarkIsWrong & " " & VariableName,
							   MsgBoxStyle.Exclamation, "", 0)
									Continue For
								End If

								'Let's hunt for the bookmark start and  End
								Dim BookmarkStartOfBmk As BookmarkStart = Nothing
								Dim Start As Integer = -1
								' Only the first BookmarkStart with the exact name is kept; Start
								' stays -1 if none is found, which disables removal in the start
								' paragraph.
								For Each element As Inline In StartParagrapheDuBmk.Inlines
									Dim typ As ElementType = element.ElementType
									If typ = ElementType.BookmarkStart AndAlso BookmarkStartOfBmk Is Nothing Then
										Dim Bd = DirectCast(element, BookmarkStart)
										If Bd.Name = BmkToFind Then
											BookmarkStartOfBmk = Bd
											Start = StartParagrapheDuBmk.Inlines.IndexOf(Bd)
										End If
									End If
								Next

								Dim BookmarkEndOfBmk As BookmarkEnd = Nothing
								Dim EndInt As Integer = -1
								For Each element As Inline In EndParagrapheDuBmk.Inlines
									Dim typ As ElementType = element.ElementType
									If typ = ElementType.BookmarkEnd AndAlso BookmarkEndOfBmk Is Nothing Then
										Dim Bd = DirectCast(element, BookmarkEnd)
										If Bd.Name = BmkToFind Then
											BookmarkEndOfBmk = Bd
											EndInt = EndParagrapheDuBmk.Inlines.IndexOf(Bd)
										End If
									End If
								Next

								'Now we must delete all element between start and the start of the bmk

								'First we delete all block between the paragraph that contains the bmk Start and the paragraph
								'that contains the end bmk
								'er go from the end to the beginning, otherwise je will not delete the right block

								For I1 As Integer = ParentOfStartParagrapheDuBmk.Blocks.Count - 1 To 0 Step -1
									' Blocks are visited from last to first so that removing a
									' middle block does not shift the indexes of the start block
									' still to be visited. Only blocks from the start paragraph to
									' the end paragraph are touched; blocks strictly between them
									' are removed whole.
									If I1 <= IndexOfSectionOfEndPargrapheDuBmk And I1 >= IndexOfSectionOfStartParagrapheDuBmk Then
										'This block contains or is before the start bmk or is after the end bmk
										If I1 = IndexOfSectionOfStartParagrapheDuBmk And
												IndexOfSectionOfStartParagrapheDuBmk = IndexOfSectionOfEndPargrapheDuBmk Then
											'Here we have a block that is the same as the start block and the end block
											If Start > -1 And EndInt > -1 Then
												' Removing at Start repeatedly deletes
												' EndInt-Start+1 inlines, including both markers;
												' for example, Start=2 and EndInt=5 removes four
												' inlines, the ones originally at 2 through 5.
												For I2 As Integer = EndInt To Start Step -1
													DirectCast(ParentOfStartParagrapheDuBmk.Blocks(I1), Paragraph).Inlines.RemoveAt(Start)
												Next
											End If

										ElseIf I1 = IndexOfSectionOfStartParagrapheDuBmk Then
											'Here we have the start 
											If Start > -1 Then
												' The loop bound is evaluated once, so Count-Start
												' inlines are removed from the tail; for example,
												' Count=7 and Start=3 removes indexes 6, 5, 4 and 3,
												' from the bookmark start to the end of the
												' paragraph.
												For I2 As Integer = Start To DirectCast(ParentOfStartParagrapheDuBmk.Blocks(I1), Paragraph).Inlines.Count - 1
													DirectCast(ParentOfStartParagrapheDuBmk.Blocks(I1), Paragraph).Inlines.RemoveAt(DirectCast(ParentOfStartParagrapheDuBmk.Blocks(I1), Paragraph).Inlines.Count - 1)
												Next
											End If
										ElseIf I1 = IndexOfSectionOfEndPargrapheDuBmk Then
											' Removes the EndInt inlines ahead of the bookmark
											' end; for example, EndInt=3 removes three inlines
											' from index 0, leaving the end marker first.
											If EndInt > 0 Then
												For I2 As Integer = EndInt - 1 To 0 Step -1
													DirectCast(ParentOfStartParagrapheDuBmk.Blocks(I1), Paragraph).Inlines.RemoveAt(0)
												Next
											End If
										Else
											ParentOfStartParagrapheDuBmk.Blocks.RemoveAt(I1)
										End If

									End If
								Next
								' Now we insert the document
								Dim TheNameOfTheDocumentToInsert = Trim(ds.BmkInsertArray(I).FullFileName)
								If TheNameOfTheDocumentToInsert = "" Then
									MdlCommonQDV.MsgBox(My.Resources.Resources.MustProvideFileNameForInsertBmk, MsgBoxStyle.Exclamation, "", 0)
									Continue For
								End If
								' A path starting with ".." is rebased: its first two characters
								' are dropped and the rest is appended to the application startup
								' path, or to a fixed source folder when a debugger is attached;
								' for example, "..\T\a.docx" becomes startup path & "\T\a.docx".
								If Left(TheNameOfTheDocumentToInsert & Space(2), 2) = ".." Then
									If System.Diagnostics.Debugger.IsAttached Then
										TheNameOfTheDocumentToInsert = "C:\Pro\7.00 sources files\Shared\QDV" & Trim(Mid(TheNameOfTheDocumentToInsert & Space(3), 3))
									Else
										TheNameOfTheDocumentToInsert = LorsaTro.Common.CommonUtility.ApplicationStartupPath() & Trim(Mid(TheNameOfTheDocumentToInsert & Space(3), 3))
									End If
								End If
								If TheNameOfTheDocumentToInsert = "" Then Continue For
								Dim Zero As Integer = 0 'inutile
								' Only the section is needed here; the index output is ignored.
								' Insertion uses the start paragraph's block index, and that
								' paragraph survives the deletion above.
								Dim SectionWhereToInsert = GetParentSection(EndParagrapheDuBmk, Zero)
								InsertDocumentInSection(TheNameOfTheDocumentToInsert,
									SectionWhereToInsert, IndexOfSectionOfStartParagrapheDuBmk, 0, "", "", -1, "", 0)

							End If
						End If
					End With
				Next I
			Catch ex As Exception
				' Any unexpected failure stops the progress bar, shows the message and returns it,
				' abandoning the remaining entries.
				If ds.BmkInsertArray.Length > 0 Then
					QDAPI.clGuiWrapper.MainWaitingBar.StopAllProcesses()
				End If
				MdlCommonQDV.MsgBox(My.Resources.Resources.CantManageInsertBMK & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, My.Resources.Resources.CannotRefresh, 0)
				Return My.Resources.Resources.CantManageInsertBMK & " " & ex.Message
			End Try

			If ds.BmkInsertArray.Length > 0 Then
				QDAPI.clGuiWrapper.MainWaitingBar.StopProcess()
			End If

			Return ""
		End Function

		''' <summary>
		''' Adds one row for TheDocumentChild to CloneOfWBS: a .docx or a picture merged into a row,
		''' a blank row if the file is missing and missing files are ignored, otherwise an error
		''' row. StartRowInTable is incremented once in every case.
		''' </summary>
		Private Sub InsertChildDocumentWBS(TheDocumentChild As String, ByRef CloneOfWBS As GemBox.Document.Tables.Table, ByRef StartRowInTable As Integer, i As Integer)
			Dim ErrorStatus As String = ""
			If IO.File.Exists(TheDocumentChild) Then
				Dim DocToInsert As DocumentModel = Nothing
				Dim PictureToInsert As Picture = Nothing
				' The extension test is case-insensitive, and any extension other than .docx is
				' treated as a picture file.
				If IO.Path.GetExtension(TheDocumentChild).ToLower = ".docx" Then
					'we must insert a Word Document
					Try
						DocToInsert = DocumentModel.Load(TheDocumentChild, LoadOptions.DocxDefault)
					Catch ex As Exception
						ErrorStatus = My.Resources.Resources.CannotReadDocumentError & " " & TheDocumentChild & vbCrLf & vbCrLf & ex.Message
					End Try
				Else
					'we must insert a picture
					Try
						PictureToInsert = GetPictureFromFile(TheDocumentChild)
					Catch ex As Exception
						ErrorStatus = My.Resources.Resources.CannotReadDocumentError & " " & TheDocumentChild & vbCrLf & vbCrLf & ex.Message

					End Try
				End If
				If ErrorStatus = "" Then
					ErrorStatus = ClGemBoxInAPI.RemoveChar13and10and9(ErrorStatus)
					Dim IsNewStartRow As Boolean = False
					Dim NewStartRowPosition As Integer = 0
					' When GetProperlyMergedRow reports a new start row, InsertDocument receives
					' NewStartRowPosition-1 instead of 0.
					Dim TheStartRow = GetProperlyMergedRow(False, 0, CloneOfWBS, IsNewStartRow, NewStartRowPosition)
					If Not IsNewStartRow Then
						InsertDocument(DocToInsert, PictureToInsert, False, TheStartRow,
						Nothing, 0, 0, "", 0, "", "", 0, -1, i)
					Else
						InsertDocument(DocToInsert, PictureToInsert, False, TheStartRow,
						Nothing, 0, 0, "", 0, "", "", NewStartRowPosition - 1, -1, i)
					End If

					' With a total line, the row goes before the last row so the total stays at
					' the bottom; for example, with 10 rows it is inserted at index 9.
					If Not ds.PatternWBS(i).HasTotalLine Then
						CloneOfWBS.Rows.Insert(CloneOfWBS.Rows.Count, TheStartRow)
					Else
						CloneOfWBS.Rows.Insert(CloneOfWBS.Rows.Count - 1, TheStartRow)
					End If

					StartRowInTable += 1
					DocToInsert = Nothing
					PictureToInsert = Nothing
				End If
			Else
				' A missing file flags GlobalErrorWasMet and produces an error row, unless
				' IgnoreAllMissingFiles is set, in which case an empty merged row keeps the table
				' layout.
				If Not ds.IgnoreAllMissingFiles Then
					ErrorStatus = My.Resources.Resources.CannotAccessInRowDoc & " " & TheDocumentChild
					GlobalErrorWasMet = True
				Else
					Dim TheStartRow As TableRow = GetProperlyMergedRow(False, 0, CloneOfWBS, False, 0)
					If Not ds.PatternWBS(i).HasTotalLine Then
						CloneOfWBS.Rows.Insert(CloneOfWBS.Rows.Count, TheStartRow)
					Else
						CloneOfWBS.Rows.Insert(CloneOfWBS.Rows.Count - 1, TheStartRow)
					End If

					StartRowInTable += 1
				End If
			End If
			If ErrorStatus <> "" Then
				ErrorStatus = ClGemBoxInAPI.RemoveChar13and10and9(ErrorStatus)
				' The error text becomes a single cell spanning as many columns as the table's
				' last row, placed by the same total-line rule as content rows.
				Dim NewError As New TableRow(document, New Tables.TableCell(document, New Block() {New Paragraph(document, ErrorStatus)}) With {.ColumnSpan = GetColumnCountOfLastRow(CloneOfWBS)})
				If Not ds.PatternWBS(i).HasTotalLine Then
					CloneOfWBS.Rows.Insert(CloneOfWBS.Rows.Count, NewError)
				Else

					CloneOfWBS.Rows.Insert(CloneOfWBS.Rows.Count - 1, NewError)
				End If
				StartRowInTable += 1
			End If
		End Sub

		Private Function GetPictureFromFile(FileName As String) As Picture

			' Exceptions from constructing the picture propagate to the caller, which turns them
			' into an error row.
			Return New Picture(document, FileName)
		End Function
	End Class
End Namespace
