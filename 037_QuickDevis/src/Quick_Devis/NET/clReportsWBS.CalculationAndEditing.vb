' Fills and edits the WBS report sheet. It writes the VAT and total header rows in the report
' culture and in each language column, turns a stored BoQ memo blob into one or more formatted
' description rows, and reacts to selection changes and cell edits. The methods share report state
' such as ExpandedWorksheet, the ColumnDescs and language column maps, ReportSettings and wbView.
' Most sheet writes are bracketed by Unprotect and Protect. Task rows are recognised by a
' 24-character key in column 0, which both the total header writer and GetTaskOfActiveCell rely
' on.
Option Strict Off
Option Explicit On

Imports [Dispatcher]
Imports GemBox.Spreadsheet
Imports KSGantt
Imports QDAPI
Imports QDAPI.Common
Imports QDAPI.Estimate
Imports AlroNia
Imports QDV
Imports QdvArticleDataManager
Imports QdvCommonApi
Imports QDVUserAPI.User
Imports QdvWorksheet
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports LorsaTro.Data.Local
Imports LorsaTro.MainApplication
Imports LorsaTro.ManagementBridge
Imports LorsaTro.WorkbookView
Imports SyveVik
Imports MelneRia
Imports LorsaTroUIGlobals
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports System.ComponentModel
Imports System.Globalization
Imports System.Text

Namespace Quick_Devis.NET
	Partial Public Class clReportsWBS
		Inherits clReports
		Implements IEditColumns
		''' <summary>
		''' seize vat calculation options inserted by user
		''' TotalHeaderRow: row of total header
		''' </summary>
		''' <param name="TotalHeaderRow"></param>
		Private Sub SetCalculationOptionsInternal(ByVal TotalHeaderRow As Integer)
			' The sheet stays unprotected from here until the Protect call at the end, so every
			' write below can reach locked cells.
			Unprotect()
			'the calcultion options that may be different for each tab:tax rate and tax label
			Dim TauxTVA As Double = 21
			' The label starts as the resource text in the report culture and is replaced below
			' only by a non-empty TaxLabel translation.
			Dim TauxTVAText As String = My.Resources.Resources.ResourceManager.GetString("BoQXLS_VAT", ReportSettings.ReportCulture)
			' Any failure reading the estimate value is swallowed, so the method always goes on
			' with some rate.
			Try : TauxTVA = estimate.GetInformationValue("VATRATE", False) : Catch ex As Exception : End Try
			Try
				Dim TauxTVAText2 As String
				' TaxLabel is a multi-language text, and only the part for the report culture is
				' taken from it.
				TauxTVAText2 = LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(estimate.GetInformationText("TaxLabel", False), ReportSettings.ReportCulture.ToString)
				If TauxTVAText2 <> "" Then
					TauxTVAText = TauxTVAText2
				End If
			Catch ex As Exception : End Try
			Dim NameVat As IName
			' The rate is set whether or not the VAT rows show (as the BoQ does), so the hidden rows hold the tax when the
			' fill replaces their formulas with values, and the VAT rows toggle of a filled report shows them right.
			NameVat = wbView.ActiveWorkbookSet.Workbooks(1).Names("VATRate")
			' A workbook without a VATRate name is skipped silently.
			If NameVat IsNot Nothing Then
				' The name takes a fraction, not a percent. For example, a rate of 21 is written
				' as CStr(21 / 100).
				NameVat.RefersTo = CStr(TauxTVA / 100)
			End If
			' There are three cases. Including VAT uses all three header rows (excluding VAT,
			' rate, including VAT). Excluding VAT uses only the first row. With neither, all three
			' rows are hidden.
			If ReportSettings.ReportTotalIncludingVAT Then
				' Each description column gets the three labels in the report culture. The
				' currency suffix is added only when ReportCurrenciesOnTotals is set.
				For Each col As Integer In ColumnDescs.Values
					DetailedValues.SetText(TotalHeaderRow, col, String.Format(My.Resources.Resources.ResourceManager.GetString("BoQ_TotalExcludingVAT", ReportSettings.ReportCulture), TauxTVAText) & If(ReportSettings.ReportCurrenciesOnTotals, " (" & estimate.GetDefaultCurrency() & ")", ""))
					DetailedValues.SetText(TotalHeaderRow + 1, col, String.Format(My.Resources.Resources.ResourceManager.GetString("BoQ_VATRate", ReportSettings.ReportCulture), TauxTVAText, TauxTVA))
					DetailedValues.SetText(TotalHeaderRow + 2, col, String.Format(My.Resources.Resources.ResourceManager.GetString("BoQ_TotalIncludingVAT", ReportSettings.ReportCulture), TauxTVAText) & If(ReportSettings.ReportCurrenciesOnTotals, " (" & estimate.GetDefaultCurrency() & ")", ""))
				Next
				' Only the formats of the first header row, from column 26 to MaxCol, are copied
				' onto the two rows below it, so the three rows look alike.
				ExpandedWorksheet.Cells(TotalHeaderRow, 26, TotalHeaderRow, MaxCol).Copy(ExpandedWorksheet.Cells(TotalHeaderRow + 1, 26, TotalHeaderRow + 1, MaxCol), PasteType.Formats, PasteOperation.None, False, False)
				ExpandedWorksheet.Cells(TotalHeaderRow, 26, TotalHeaderRow, MaxCol).Copy(ExpandedWorksheet.Cells(TotalHeaderRow + 2, 26, TotalHeaderRow + 2, MaxCol), PasteType.Formats, PasteOperation.None, False, False)
				ExpandedWorksheet.Cells(TotalHeaderRow, 0, TotalHeaderRow + 2, 0).EntireRow.AutoFit()
				ExpandedWorksheet.Cells(TotalHeaderRow, 0, TotalHeaderRow + 2, 0).EntireRow.Hidden = False
				' The workbook is recalculated after the rows are unhidden and VATRate has
				' changed.
				wbView.ActiveWorkbookSet.Calculate()
				' Language columns get the same labels translated into the culture named by their
				' row 7 header text, overwriting the report culture text written above.
				For Each lang As Integer In ColumnDescLanguagesProgress.Keys
					For Each col As Integer In ColumnDescLanguagesProgress(lang).Keys
						Dim stColLang As String = ""
						Dim Ty As frmSpecialColumn.SpecialColumnType = frmSpecialColumn.GetSpecialColumnType(ExpandedWorksheet.Cells(7, col).Text, stColLang)
						If Ty = frmSpecialColumn.SpecialColumnType.ColumnLanguage Then
							Dim lang2 As CultureInfo
							' An unknown culture name from a column header falls back to en-US
							' instead of stopping the method.
							Try : lang2 = New CultureInfo(stColLang) : Catch ex As Exception : lang2 = New CultureInfo("en-US") : End Try
							DetailedValues.SetText(TotalHeaderRow, col, String.Format(My.Resources.Resources.ResourceManager.GetString("BoQ_TotalExcludingVAT", lang2), TauxTVAText) & If(ReportSettings.ReportCurrenciesOnTotals, " (" & estimate.GetDefaultCurrency() & ")", ""))
							DetailedValues.SetText(TotalHeaderRow + 1, col, String.Format(My.Resources.Resources.ResourceManager.GetString("BoQ_VATRate", lang2), TauxTVAText, TauxTVA))
							DetailedValues.SetText(TotalHeaderRow + 2, col, String.Format(My.Resources.Resources.ResourceManager.GetString("BoQ_TotalIncludingVAT", lang2), TauxTVAText) & If(ReportSettings.ReportCurrenciesOnTotals, " (" & estimate.GetDefaultCurrency() & ")", ""))

						End If
					Next
				Next
			ElseIf ReportSettings.ReportTotalExcludingVAT Then
				' Here the currency suffix also needs ReportTypeIsWBSOrCoC, unlike the
				' including-VAT case.
				For Each col As Integer In ColumnDescs.Values
					DetailedValues.SetText(TotalHeaderRow, col, My.Resources.Resources.ResourceManager.GetString("BoQ_TotalAmount", ReportSettings.ReportCulture) & If(ReportSettings.ReportCurrenciesOnTotals AndAlso ReportSettings.ReportTypeIsWBSOrCoC, " (" & estimate.GetDefaultCurrency() & ")", ""))
				Next
				ExpandedWorksheet.Cells(TotalHeaderRow, 0, TotalHeaderRow, 0).EntireRow.AutoFit()
				ExpandedWorksheet.Cells(TotalHeaderRow, 0, TotalHeaderRow, 0).EntireRow.Hidden = False
				' The rate and including-VAT rows are hidden because only the single total row
				' applies.
				ExpandedWorksheet.Cells(TotalHeaderRow + 1, 0, TotalHeaderRow + 2, 0).EntireRow.Hidden = True

				For Each lang As Integer In ColumnDescLanguagesProgress.Keys
					For Each col As Integer In ColumnDescLanguagesProgress(lang).Keys
						Dim stColLang As String = ""
						Dim Ty As frmSpecialColumn.SpecialColumnType = frmSpecialColumn.GetSpecialColumnType(ExpandedWorksheet.Cells(7, col).Text, stColLang)
						If Ty = frmSpecialColumn.SpecialColumnType.ColumnLanguage Then
							Dim lang2 As CultureInfo
							Try : lang2 = New CultureInfo(stColLang) : Catch ex As Exception : lang2 = New CultureInfo("en-US") : End Try
							DetailedValues.SetText(TotalHeaderRow, col, My.Resources.Resources.ResourceManager.GetString("BoQ_TotalAmount", lang2) & If(ReportSettings.ReportCurrenciesOnTotals AndAlso ReportSettings.ReportTypeIsWBSOrCoC, " (" & estimate.GetDefaultCurrency() & ")", ""))
						End If
					Next
				Next
			Else
				' With neither total option set, all three header rows are hidden.
				ExpandedWorksheet.Cells(TotalHeaderRow, 0, TotalHeaderRow + 2, 0).EntireRow.Hidden = True
			End If
			' Borders are removed on all three rows whether or not they are shown.
			ExpandedWorksheet.Cells(TotalHeaderRow, 26, TotalHeaderRow + 2, MaxCol).Borders.LineStyle = LineStyle.None

			' The 24-character key in column 0 equals "001" padded with zeros. It lets
			' GetTaskOfActiveCell, walking upward, treat the total header as a task row.
			DetailedValues.SetText(TotalHeaderRow, 0, "001000000000000000000000")
			Protect()
		End Sub
		''' <summary>
		''' The total header rows are written only when the page break layout has placed them, that
		''' is, when StartTotalHeader is above zero.
		''' </summary>
		Friend Overrides Sub SetCalculationOptions(Optional ByVal OldFreeAreaSize As Integer = -1)
			If clPageBreak.Rows.StartTotalHeader > 0 Then SetCalculationOptionsInternal(clPageBreak.Rows.StartTotalHeader)
		End Sub

		''' <summary>
		''' Decodes a BoQ memo blob into task entries and writes them from TheStartingRowInDetailled
		''' downward, for the columns mapped to ProgressStatement. It returns how many rows were
		''' used, which is at least 1. For example, three entries give three rows when
		''' ReportShowAllRows is set, and otherwise one row.
		''' </summary>
		Friend Function Write2BoqFromBoqMemo(ByVal TheStartingRowInDetailled As Integer, ByVal DataMemo() As Byte, ByVal ProgressStatement As Integer) As Integer
			Dim MyBoqTaskImaged As Ixdaza.CommonApi.BlobManagement.BoQTaskImage
			Dim l, k As Integer
			Dim HaBold, HaItalic, HaUnderline, HaStrike As Boolean
			Dim HaVAlign, HaHAlign, HaTextLayout As Integer
			Dim HaFontName As String = ""
			Dim HaFontSize As Integer
			Dim WrapText As Boolean
			Dim CellRange As IRange
			Dim IsOutline, IsShadow As Boolean
			Dim desc As String = ""
			Dim DescCounter As Integer = 0
			Dim BackColor As System.Drawing.Color = System.Drawing.Color.Transparent
			Dim ForeColor As System.Drawing.Color = System.Drawing.Color.Black

			Write2BoqFromBoqMemo = 1
			'Memo wird in eine Bytearray geschreiben
			MyBoqTaskImaged = QDAPI.BlobManager.GetBoqTaskImage(DataMemo)

			' The loop below always reads BoQTaskBuffer(0), so a missing buffer is sized with
			' SetSize(1) first.
			If MyBoqTaskImaged.BoQTaskBuffer Is Nothing Then MyBoqTaskImaged.SetSize(1)

			DescCounter = MyBoqTaskImaged.BoQTaskBuffer.Length

			' Without ReportShowAllRows, only the first entry is written, whatever the buffer
			' holds.
			If DescCounter > 1 AndAlso Not ReportSettings.ReportShowAllRows Then DescCounter = 1

			k = 0
			' l is the sheet row and k the buffer index. They advance together, so entry k lands
			' on row TheStartingRowInDetailled + k.
			For l = TheStartingRowInDetailled To TheStartingRowInDetailled + DescCounter - 1
				With MyBoqTaskImaged.BoQTaskBuffer(k)
					desc = .Description
					HaHAlign = .Halign
					WrapText = .WrapText
					HaVAlign = .Valign
					HaTextLayout = .Orientation
					HaFontName = .FontName
					HaFontSize = .FontSize
					HaBold = .FontBold
					HaItalic = .FontItalic
					HaUnderline = .FontUnderlined
					HaStrike = .FontStrikeThrough
					ForeColor = .ForeColor
					BackColor = .BackColor
				End With
				IsOutline = False
				IsShadow = False
				CellRange = Nothing

				' CellRange collects every cell of this row that takes the entry's formatting: the
				' description column, its language columns and the user columns with formatting.
				If ColumnDescs.ContainsKey(ProgressStatement) Then
					CellRange = CellsImageDetailed(l, ColumnDescs(ProgressStatement))
					' When language columns exist, or no report language is set, the main
					' description uses the default text. Otherwise it uses the report language and
					' falls back to the default when that translation is empty.
					If ReportSettings.ReportLanguage = "" OrElse (ColumnDescLanguagesProgress.ContainsKey(ProgressStatement) AndAlso ColumnDescLanguagesProgress(ProgressStatement).Count > 0) Then
						' The leading apostrophe stores the text as a literal string, so text that
						' looks like a number or formula is not converted.
						CellRange.Value = "'" & LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(desc, "")
					Else
						CellRange.Value = "'" & LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(desc, ReportSettings.ReportLanguage)
						If CellRange.Value = "" Then CellRange.Value = "'" & LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(desc, "")
					End If
				End If
				If ColumnDescLanguagesProgress.ContainsKey(ProgressStatement) Then
					' Each language column gets the description in the culture stored for that
					' column.
					For Each cl As Integer In ColumnDescLanguagesProgress(ProgressStatement).Keys
						CellsImageDetailed(l, cl).Value = "'" & LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(desc, ColumnDescLanguagesProgress(ProgressStatement)(cl))
						If CellRange Is Nothing Then
							CellRange = CellsImageDetailed(l, cl)
						Else
							CellRange = CellRange.Union(CellsImageDetailed(l, cl))
						End If
					Next
				End If
				' User columns with formatting take the same font, alignment and colours as the
				' description, though their values are left unchanged.
				For Each i As Integer In FillVars.UserColsWithFormatting
					If CellRange Is Nothing Then
						CellRange = CellsImageDetailed(l, i)
					Else
						CellRange = CellRange.Union(CellsImageDetailed(l, i))
					End If
				Next
				' CellRange stays Nothing only when no description, language or formatted user
				' column is mapped. In that case no formatting is applied.
				If CellRange IsNot Nothing Then
					CellRange.HorizontalAlignment = HaHAlign
					CellRange.WrapText = WrapText
					CellRange.VerticalAlignment = HaVAlign
					CellRange.Orientation = HaTextLayout
					CellRange.Font.Name = HaFontName
					CellRange.Font.Size = HaFontSize
					CellRange.Font.Bold = HaBold
					CellRange.Font.Italic = HaItalic
					If HaUnderline Then CellRange.Font.Underline = UnderlineStyle.Single Else CellRange.Font.Underline = UnderlineStyle.None
					CellRange.Font.Strikethrough = HaStrike
					CellRange.Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(ForeColor)
					' Back colours apply only with ReportColorMakers. A white entry colour is not
					' copied. Instead, the description and language cells take the colour of the
					' same column on FirstRowInExpanded, while user formatting columns keep their
					' colour.
					If ReportSettings.ReportColorMakers Then
						If BackColor.ToArgb() <> System.Drawing.Color.White.ToArgb() Then
							CellRange.Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(BackColor)
						Else
							'take as backcolor the color of the top header
							If ColumnDescs.ContainsKey(ProgressStatement) Then
								CellsImageDetailed(l, ColumnDescs(ProgressStatement)).Interior.Color = CellsImageDetailed(FirstRowInExpanded, ColumnDescs(ProgressStatement)).Interior.Color
							End If
							If ColumnDescLanguagesProgress.ContainsKey(ProgressStatement) Then
								For Each cl As Integer In ColumnDescLanguagesProgress(ProgressStatement).Keys
									CellsImageDetailed(l, cl).Interior.Color = CellsImageDetailed(FirstRowInExpanded, cl).Interior.Color
								Next
							End If
						End If
					End If
					CellRange.Font.OutlineFont = IsOutline
					CellRange.Font.Shadow = IsShadow
				End If

				' Unit language columns always get their translation, even when the unit is empty.
				If ColumnUnitLanguagesProgress.ContainsKey(ProgressStatement) Then
					For Each cl As Integer In ColumnUnitLanguagesProgress(ProgressStatement).Keys
						CellsImageDetailed(l, cl).Value = "'" & LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(MyBoqTaskImaged.BoQTaskBuffer(k).Unit, ColumnUnitLanguagesProgress(ProgressStatement)(cl))
					Next
				End If
				If MyBoqTaskImaged.BoQTaskBuffer(k).Unit <> "" AndAlso ColumnUnits.ContainsKey(ProgressStatement) Then
					Dim StUn As String = ""
					Dim Translated As Boolean = False
					' The unit follows the same language choice as the description. Translated
					' marks that the default-language text was used.
					If ReportSettings.ReportLanguage = "" OrElse (ColumnUnitLanguagesProgress.ContainsKey(ProgressStatement) AndAlso ColumnUnitLanguagesProgress(ProgressStatement).Count > 0) Then
						StUn = LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(MyBoqTaskImaged.BoQTaskBuffer(k).Unit, "")
						Translated = True
					Else
						StUn = LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(MyBoqTaskImaged.BoQTaskBuffer(k).Unit, ReportSettings.ReportLanguage)
						If StUn = "" Then
							StUn = LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(MyBoqTaskImaged.BoQTaskBuffer(k).Unit, "")
							Translated = True
						End If
					End If
					' On the first entry, a default-language unit overwrites only an empty unit
					' cell. Sub-entries, and units in the report language, are always written.
					If k <> 0 OrElse Not Translated OrElse (CellsImageDetailed(l, ColumnUnits(ProgressStatement)).Text = "") Then CellsImageDetailed(l, ColumnUnits(ProgressStatement)).Value = "'" & StUn
				End If

				' Item numbers and quantities are written only for sub-entries (k of 1 or more),
				' never for the first one.
				If k >= 1 Then            '*1,1
					If ColumnItems.ContainsKey(ProgressStatement) Then CellsImageDetailed(l, ColumnItems(ProgressStatement)).Value = "'" & MyBoqTaskImaged.BoQTaskBuffer(k).Item
					' A numeric zero quantity clears the cell. Any other value, numeric or not, is
					' written as text.
					If IsNumeric(MyBoqTaskImaged.BoQTaskBuffer(k).Quantity) AndAlso CDbl(MyBoqTaskImaged.BoQTaskBuffer(k).Quantity) = 0 Then
						If ColumnQtys.ContainsKey(ProgressStatement) Then CellsImageDetailed(l, ColumnQtys(ProgressStatement)).Value = ""
					Else
						If ColumnQtys.ContainsKey(ProgressStatement) Then CellsImageDetailed(l, ColumnQtys(ProgressStatement)).Value = "'" & MyBoqTaskImaged.BoQTaskBuffer(k).Quantity
					End If
				End If                    '1,1*
				k += 1
			Next
			'return the number of lines written in Write2BoQ_from_BoQMemo
			If DescCounter > 0 Then Write2BoqFromBoqMemo = DescCounter Else Write2BoqFromBoqMemo = 1
		End Function
		''' <summary>
		''' Walks upward from the active row to row 12 and returns the first column 0 value that is
		''' exactly 24 characters long. For example, if the active cell is on row 20 and row 17
		''' holds a key, row 17's key is returned. When no row down to 12 matches, it returns "001"
		''' padded with zeros to 24 characters.
		''' </summary>
		Friend Function GetTaskOfActiveCell() As String
			Dim Row As Integer
			GetTaskOfActiveCell = ""
			Row = wbView.ActiveCell.Row
			Do While Row >= 12
				If Len(ExpandedWorksheet.Cells(Row, 0).Value) = 24 Then
					GetTaskOfActiveCell = ExpandedWorksheet.Cells(Row, 0).Value
					Exit Do
				End If
				Row = Row - 1
			Loop
			If Row < 12 Then GetTaskOfActiveCell = "001".PadRight(24, "0")
		End Function

		''' <summary>
		''' Changing RangeSelection inside this handler can select cells again. The Busy state makes
		''' any such nested call do nothing until the Finally block sets it back to Idle.
		''' </summary>
		Friend Overrides Sub RangeSelectionChanged()
			If Me.Initialized = False OrElse WizardBusy Then Exit Sub

			If State = ClassState.Idle Then
				State = ClassState.Busy

				Dim selRange As IRange
				selRange = wbView.RangeSelection
				' BeginUpdate and Unprotect are paired with EndUpdate and Protect in the Finally
				' block, so an exception or early exit still restores them.
				wbView.BeginUpdate()
				'Open the protection
				Unprotect()

				Try
					Dim wb As IWorksheet
					wb = ExpandedWorksheet
					'the width must be computed onlyu if the user additionns some rows exapnded or task
					If ColumnWidthMode And Not wbView.RangeSelection.IsEntireColumns Then
						ColumnWidthMode = False
						Protect()
					End If

					Dim Behav As MyWorkbookView.ViewBehavior
					Dim RangeTy As clReports.TypeOfRange
					' The view behaviour is reset on each selection. On the BoQ sheet, for BoQ
					' cells and price list cells, values are not shown in the edit control, and
					' double-click is blocked on the header row. The condensed sheet hands editing
					' back to the default editor.
					Behav = wbView.GetBehavior
					Behav.NoDoubleClick = False
					Behav.OwnEdit = True
					Behav.ShowValueInEditControl = True
					Dim contNow As QDAPI.Common.Context = GetContext(True)
					If Header = 0 Then  'BoQ
						If contNow = Context.Cells_BoQ OrElse contNow = Context.PriceList Then
							Behav.ShowValueInEditControl = False
							If wbView.ActiveCell.Row = HeaderRow1 Then 'header
								Behav.NoDoubleClick = True
							End If
						End If
					Else   'condensed BoQ
						Behav.OwnEdit = False
						Behav.NoDoubleClick = False
					End If
					wbView.SetBehavior(Behav)
					AdaptContextMenus()

					RangeTy = RangeType()
					' For a single BoQ cell in a BoQ cells column, DuplicateFormula is called for
					' that cell's column and row.
					If RangeTy = TypeOfRange.CellInBoQ Then
						'Shift++ en Ctrl+Shift++
						If contNow = Context.Cells_BoQ Then
							DuplicateFormula(ExpandedWorksheet, wbView.ActiveCell.Column, wbView.ActiveCell.Row)
						End If
					Else
						If RangeTy = TypeOfRange.Columns Then
							Dim SelAdr As String
							SelAdr = ""
							' The address of every area is joined with ListSeparator so that all
							' selected areas widen to entire columns together. The active cell is
							' then reactivated so it does not move.
							SelAdr = selRange.Areas(0).Address
							For y As Integer = 1 To selRange.AreaCount - 1
								SelAdr = SelAdr & ListSeparator & selRange.Areas(y).Address
							Next
							Dim cel As IRange = wbView.ActiveCell
							wbView.RangeSelection = wb.Cells(SelAdr).EntireColumn
							cel.Activate()
						Else
							' Selecting the whole sheet is narrowed to entire columns 0 to MaxCol.
							If RangeTy = TypeOfRange.Sheet Then wbView.RangeSelection = wb.Cells(0, 0, 0, MaxCol).EntireColumn
						End If
					End If
					If wbView.RangeSelection.Row > 0 Then
						' The early exit still runs the Finally block, so the state, protection
						' and update count are restored.
						If GetTaskOfActiveCell() = "" Then Exit Sub
					End If
					AdaptRibbon()
					AdaptContextMenus()
					AdaptPagingLabel()

				Catch ex As Exception
					MyError(ex, True)
				Finally
					State = ClassState.Idle

					Protect()
					wbView.EndUpdate()
				End Try
				' On the condensed sheet, a click while the format painter is active pastes
				' formats onto the new selection after the main work is done.
				If Me.Header <> 0 Then 'for condensed
					If Elegant.Ui.MainForm.FormatPainterCellClicked Then Elegant.Ui.MainForm.FormatPainterActive = False
					If Elegant.Ui.ApplicationCommands.FormatPainter.Data AndAlso Elegant.Ui.MainForm.FormatPainterCellClicked Then
						MyGuiConnector.PasteSpecial(wbView.RangeSelection, PasteType.Formats, PasteOperation.None, False, False)
						AdaptRibbon()
					End If
				End If
			End If
		End Sub
		''' <summary>
		''' Handles a finished cell edit. In the price list, the entry is set as the formula
		''' directly. In BoQ cell columns other than the owner column, only formulas starting with
		''' "=" are accepted. They are stored as the column formula in row 4, with "x" in row 2, and
		''' the report is refilled. Any refusal sets Cancel.
		''' </summary>
		Friend Overrides Sub EndEditBOQ(Row As Integer, Column As Integer, ByRef Entry As String, ByRef Cancel As Boolean, Optional ByVal DoNotAlterUndoRedoStack As Boolean = False, Optional ByVal UndoText As String = "")
			If frmEstimate Is Nothing Then Exit Sub
			Dim ti As New QDAPI.Estimate.TaskInfo()
			Dim tm As New QDAPI.Estimate.TaskMask()
			Dim EditFormula As Boolean = False
			Dim OwnerColOfCol As Integer
			Dim OldVal As String = ""
			Dim EditInf As EditInfo
			' In the price list every entry is a formula. Otherwise, for condensed columns, the
			' owner column is looked up from CondensedRefs.
			If GetContext(False) = Context.PriceList Then EditFormula = True Else If CondensedRefs.ContainsKey(Column) Then OwnerColOfCol = CondensedRefs(Column)
			If wbView.ActiveCell.Text IsNot Nothing Then
				If EditFormula Then
					OldVal = wbView.ActiveCell.Formula
				Else
					' Columns with "Condensed" in row 0 of DetailedValues are left without any
					' change.
					If DetailedValues(0, Column).Text = "Condensed" Then Exit Sub Else OldVal = wbView.ActiveCell.Formula
				End If
			End If
			EditInf = New EditInfo()
			EditInf.UndoFunction = AddressOf UndoEdit
			EditInf.RedoFunction = AddressOf RedoEdit
			EditInf.AlsoAction = True
			EditInf.SelectedCell = wbView.ActiveCell
			EditInf.SelectedRange = wbView.RangeSelection
			EditInf.SelectedTab = frmEstimate.TabControl1.SelectedIndex
			' Undodata keeps the previous formula and Redodata the entry. UndoEdit and RedoEdit
			' pass these on to UndoRedoEdit.
			EditInf.Undodata = OldVal
			EditInf.Redodata = Entry
			If UndoText = "" Then UndoText = String.Format(My.Resources.Resources.Undo_Entry, Entry)

			If EditFormula Then
				wbView.ActiveCell.Formula = Entry
			Else
				If Column <> ColumnOwner AndAlso GetContextOfCol(ExpandedWorksheet, Column, False) = Context.Cells_BoQ Then
					If Entry.StartsWith("=") Then
						' Formula entry needs an editable estimate. Otherwise a warning is shown
						' and the edit is cancelled.
						If frmEstimate.EditEnabled = False Then 'Estimate mustr be readonly
							MsgBox(My.Resources.Resources.BoQ_Msg_FormulaEditMode, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
							Cancel = True
							Exit Sub
						Else
							' An "x" in row 2 with a formula in row 4 means the column already has
							' a formula. Answering No keeps it and cancels the edit.
							If ExpandedWorksheet.Cells(2, Column).Value = "x" AndAlso ExpandedWorksheet.Cells(4, Column).Formula <> "" Then
								If MsgBox(String.Format(My.Resources.Resources.OverwriteExistingFormula, vbNewLine), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
									Cancel = True
									Exit Sub
								End If
							End If
							Try
								Dim t1 As String = wbView.ActiveCell.Formula
								wbView.ActiveCell.Formula = Entry
								' A formula that evaluates to an error is still kept. The extra
								' message appears only when it refers to a name with one of the
								' GLV_, SYS_, PMP_ or MGT_ prefixes.
								If wbView.ActiveCell.ValueType = ValueType.Error Then

									If CBool(InStr(wbView.ActiveCell.Formula.ToUpper(), "GLV_")) OrElse CBool(InStr(wbView.ActiveCell.Formula.ToUpper(), "SYS_")) OrElse CBool(InStr(wbView.ActiveCell.Formula.ToUpper(), "PMP_")) OrElse CBool(InStr(wbView.ActiveCell.Formula.ToUpper(), "MGT_")) Then
										MsgBox(My.Resources.Resources.BoQ_Msg_GlobalVariableInFormula, MsgBoxStyle.Information, My.Resources.Resources.General_Information, 0)
									End If
								End If
								Unprotect()
								ExpandedWorksheet.Cells(2, Column).Value = "x"
								' Only the formula is copied into row 4, then the profile is saved
								' and the report refilled so every row picks up the new column
								' formula.
								wbView.ActiveCell.Copy(ExpandedWorksheet.Cells(4, Column), PasteType.Formulas, PasteOperation.None, False, False)
								Protect()
								SaveProfile("")
								ReFill("", True, False)
							Catch ex As Exception
								' Any exception while setting, copying or refilling is reported as
								' an invalid formula, and the edit is cancelled.
								MsgBox(My.Resources.Resources.BoQ_Msg_InvalidFormula, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
								Cancel = True
							End Try
						End If
					Else
						' Plain values are refused in BoQ cell columns, so the cell keeps its
						' formula.
						MsgBox(My.Resources.Resources.OnlyFormulasAllowed, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
						Cancel = True
						Exit Sub
					End If

				End If

			End If
		End Sub
		''' <summary>
		''' posInfo is converted to EditInfo through the implicit conversion that Option Strict Off
		''' allows. The previous formula is then reapplied.
		''' </summary>
		Private Sub UndoEdit(ByVal posInfo As MelneRia.clUndoBase2.PositionInfo)
			Dim EditInf As EditInfo = posInfo
			UndoRedoEdit(posInfo, EditInf.Undodata)
		End Sub
		''' <summary>
		''' Same as UndoEdit, but it reapplies the entered text.
		''' </summary>
		Private Sub RedoEdit(ByVal posInfo As MelneRia.clUndoBase2.PositionInfo)
			Dim EditInf As EditInfo = posInfo

			UndoRedoEdit(posInfo, EditInf.Redodata)
		End Sub

	End Class
End Namespace
