' Runs a tabbed Format Cells dialog that reads the formatting of a SpreadsheetGear range into
' per-category editor controls. On OK it gathers the edited values into a FormatCellsData result
' for the caller rather than writing them to the range. Each tab is loaded lazily: the first time
' it becomes selected, its control is initialized, filled from the range, and the category is
' recorded in a bit set. Leaving a tab and pressing OK both require the current tab to validate.
' OK then copies only the visited categories, and within them only the properties the controls
' mark as defined, into OutputFields, so anything untouched keeps its initial value.
Imports Elegant.Ui
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports MelneRia.CustomComboBox

Namespace FormatCells

Public Class FormatCellsDialog
	''' <summary>
	''' Sentinel color index meaning automatic color rather than an explicit color; it is written to
	''' and compared with ColorIndex-style fields.
	''' </summary>
	Private Const COLOR_INDEX_AUTOMATIC As Integer = -1
	''' <summary>
	''' Sentinel color index for no color; the fill code writes it instead of the automatic index
	''' when the pattern style is 0.
	''' </summary>
	Private Const COLOR_INDEX_NONE As Integer = -2

	Private _selectedRange As IRange
	Private _enabledCategories As CategoryFlags

	''' <summary>
	''' Bit set of categories whose tab has been loaded from the range; it gates loading in the
	''' tab-changing handler and decides which categories OK copies into the output.
	''' </summary>
	Private _initializedCategories As CategoryFlags = CategoryFlags.None

	''' <summary>
	''' Result handed back to the caller; only fields for defined values in visited categories are
	''' assigned, and the rest keep the values they had after construction.
	''' </summary>
	Private _OutputFields As FormatCellsData

	Public ReadOnly Property SelectedCategory() As CategoryFlags
		Get
			' The tab's Tag holds its CategoryFlags value, which the constructor sets only for
			' enabled tabs.
			Return CType(tabControl1.SelectedTabPage.Tag, CategoryFlags)
		End Get
	End Property

	Public ReadOnly Property OutputFields() As FormatCellsData
		Get
			Return _OutputFields
		End Get
	End Property

	''' <summary>
	''' Passed straight through to the alignment control, which decides what disabling means.
	''' </summary>
	Public WriteOnly Property DisabledAlignmentCategory() As ucFormatCellsAlignment.FormatDefinedFlags
		Set(ByVal value As ucFormatCellsAlignment.FormatDefinedFlags)
			ucAlign.DisabledAlignmentCategory = value
		End Set
	End Property

	Public WriteOnly Property DisabledFontCategory() As ucFormatCellsFont.FormatDefinedFlags
		Set(ByVal value As ucFormatCellsFont.FormatDefinedFlags)
			ucFont.DisabledFontCategory = value
		End Set
	End Property


	''' <summary>
	''' The range must not be null because every category loader reads from it. Tab page i is
	''' assumed to match position i of the category array below, so reordering either the designer's
	''' tabs or the array breaks the mapping. If initialCategory is not among the enabled ones, no
	''' tab is selected here and the Shown handler falls back to the first visible tab.
	''' </summary>
	Sub New(ByVal selectedRange As IRange, ByVal enabledCategories As CategoryFlags, ByVal initialCategory As CategoryFlags)

		If selectedRange Is Nothing Then
			Throw New ArgumentNullException("selectedRange")
		End If


		' Created before anything else so the Apply methods always have an output object to assign
		' into.
		_OutputFields = New FormatCellsData	   'NOTE: INITIALIZING STRUCTURE IN NEW IS VB BUG -- WORKS IN C#

		InitializeComponent()

		LocalizeForm()

		_selectedRange = selectedRange
		_enabledCategories = enabledCategories

		' initialize tabs so the selected tab page is the first enabled tab
		tabControl1.SelectedTabPage = Nothing
		' enumerate CategoryFlags to only enumerate when Enum value > zero
		Dim e As CategoryFlags() = {CategoryFlags.Number, CategoryFlags.Alignment, CategoryFlags.Font, CategoryFlags.Border, _
		 CategoryFlags.Fill, CategoryFlags.Protection, CategoryFlags.DateFormats}
		' Enabled tabs get their flag as Tag, which the rest of the dialog relies on; disabled
		' tabs are hidden and get no Tag. Example: enabledCategories = Number Or Font tags tab 0
		' and tab 2 and hides the other five.
		For i As Integer = 0 To e.Length - 1
			If IsFlagSet(CShort(enabledCategories), CShort(e(i))) Then
				tabControl1.TabPages(i).Tag = e(i)
				If e(i) = initialCategory Then
					tabControl1.SelectedTabPage = tabControl1.TabPages(i)
				End If
			Else
				' disable tab if it's not enabled
				tabControl1.TabPages(i).Visible = False
			End If
		Next i
	End Sub

	Private Sub LocalizeForm()
		Me.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FORM_TEXT
		Me.tabNumber.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_TAB_NUMBER
		Me.tabAlignment.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_TAB_ALIGNMENT
		Me.tabFont.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_TAB_FONT
		Me.tabBorder.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_TAB_BORDER
		Me.tabFill.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_TAB_FILL
		Me.tabProtection.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_TAB_PROTECTION
		Me.tabDate.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_TAB_DATE

		Me.btnOk.Text = My.Resources.Resources.BUTTON_OK
		Me.btnCancel.Text = My.Resources.Resources.BUTTON_CANCEL


	End Sub


	''' <summary>
	''' Prepares a category's control before its first load from the range. Number and date controls
	''' are seeded with the formula of the range's top-left cell, and the border control with the
	''' range's column and row counts. Protection has no control of its own, so only its checkbox
	''' and info texts are set.
	''' </summary>
	Private Sub InitializeCategory(ByVal cat As MelneRia.FormatCells.CategoryFlags)
		Select Case cat
			Case CategoryFlags.Number
				ucNumber.Initialize(_selectedRange(0, 0).Formula)
			Case CategoryFlags.Alignment
				ucAlign.Initialize()
			Case CategoryFlags.Number Or CategoryFlags.Alignment
			Case CategoryFlags.Font
				ucFont.Initialize()
			Case CategoryFlags.Border
				ucBorder.Initialize(_selectedRange.ColumnCount, _selectedRange.RowCount)
			Case CategoryFlags.Fill
				ucFill.Initialize()
			Case CategoryFlags.Protection
				chkHidden.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_PROTECTION_HIDDEN
				chkLocked.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_PROTECTION_LOCKED
				txtProtectionInfo.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_PROTECTION_INFO
			Case CategoryFlags.DateFormats
				ucDate.Initialize(_selectedRange(0, 0).Formula)
		End Select
	End Sub

	''' <summary>
	''' Single dispatch used both to load a category (applyToRange False: range into control) and to
	''' collect it (True: control into OutputFields). The worksheet's ProtectContents flag is
	''' cleared during the work and then set back to its saved value.
	''' </summary>
	Private Sub ApplyCategory(ByVal cat As CategoryFlags, ByVal applyToRange As Boolean)
		Dim orgProphValue As Boolean = _selectedRange.Worksheet.ProtectContents
		_selectedRange.Worksheet.ProtectContents = False

		Select Case cat
			Case CategoryFlags.Number
				ApplyNumber(applyToRange)
			Case CategoryFlags.Alignment
				ApplyAlignment(applyToRange)
			Case CategoryFlags.Font
				ApplyFont(applyToRange)
			Case CategoryFlags.Border
				ApplyBorder(applyToRange)
			Case CategoryFlags.Fill
				ApplyFill(applyToRange)
			Case CategoryFlags.Protection
				ApplyProtection(applyToRange)
			Case CategoryFlags.DateFormats
				ApplyDateFormat(applyToRange)
		End Select
		_selectedRange.Worksheet.ProtectContents = orgProphValue
	End Sub


	''' <summary>
	''' True copies the control's number format to the output only when the control marks it
	''' defined. False mirrors the range's defined state into the control and, when defined, also
	''' its format type and format string.
	''' </summary>
	Private Sub ApplyNumber(ByVal applyToRange As Boolean)
		With _selectedRange
			If applyToRange Then
				If ucNumber.NumberFormatDefined Then
					_OutputFields.Numberformat = ucNumber.NumberFormat
				End If
			Else
				ucNumber.NumberFormatDefined = .NumberFormatDefined
				If .NumberFormatDefined Then
					ucNumber.NumberFormatType = .NumberFormatType
				End If
				If .NumberFormatDefined Then
					ucNumber.NumberFormat = .NumberFormat
				End If
			End If
		End With

	End Sub
	''' <summary>
	''' The write direction checks each alignment property against the control's defined flags, so a
	''' property the user left undefined is not written. Booleans go through CInt, giving -1 for
	''' True and 0 for False.
	''' </summary>
	Private Sub ApplyAlignment(ByVal applyToRange As Boolean)
		If applyToRange Then
			With ucAlign
				If .IsFormatDefined(ucFormatCellsAlignment.FormatDefinedFlags.HorizontalAlignment) Then
					_OutputFields.HorizontalAlignment = .HorizontalAlignment
				End If

				If .IsFormatDefined(ucFormatCellsAlignment.FormatDefinedFlags.VerticalAlignment) Then
					_OutputFields.VerticalAlignment = .VerticalAlignment
				End If

				If .IsFormatDefined(ucFormatCellsAlignment.FormatDefinedFlags.WrapText) Then
					_OutputFields.WrapText = CInt(.WrapText)
				End If

				If .IsFormatDefined(ucFormatCellsAlignment.FormatDefinedFlags.ShrinkToFit) Then
					_OutputFields.ShrinkToFit = CInt(.ShrinkToFit)
				End If

				If .IsFormatDefined(ucFormatCellsAlignment.FormatDefinedFlags.MergeCells) Then
					_OutputFields.MergeCells = CInt(.MergeCells)
				End If

				If .IsFormatDefined(ucFormatCellsAlignment.FormatDefinedFlags.Orientation) Then
					_OutputFields.Orientation = .Orientation
				End If

			End With
		Else
			With _selectedRange
				' Builds the control's defined mask by OR-ing one flag for each property the range
				' reports as defined; undefined ones add 0. Example: with only horizontal
				' alignment and wrap text defined, the mask has just those two bits set.
				ucAlign.FormatDefined = CType(CShort(If(.HorizontalAlignmentDefined, ucFormatCellsAlignment.FormatDefinedFlags.HorizontalAlignment, 0) _
																  Or If(.VerticalAlignmentDefined, ucFormatCellsAlignment.FormatDefinedFlags.VerticalAlignment, 0) _
																  Or If(.WrapTextDefined, ucFormatCellsAlignment.FormatDefinedFlags.WrapText, 0) _
																  Or If(.ShrinkToFitDefined, ucFormatCellsAlignment.FormatDefinedFlags.ShrinkToFit, 0) _
																  Or If(.MergeCellsDefined, ucFormatCellsAlignment.FormatDefinedFlags.MergeCells, 0) _
																  Or If(.OrientationDefined, ucFormatCellsAlignment.FormatDefinedFlags.Orientation, 0)), ucFormatCellsAlignment.FormatDefinedFlags)

				' Values are copied only for defined properties, so the control keeps its own
				' state for the others.
				If .HorizontalAlignmentDefined Then
					ucAlign.HorizontalAlignment = .HorizontalAlignment
				End If
				If .VerticalAlignmentDefined Then
					ucAlign.VerticalAlignment = .VerticalAlignment
				End If
				If .WrapTextDefined Then
					ucAlign.WrapText = .WrapText
				End If

				If .ShrinkToFitDefined Then
					ucAlign.ShrinkToFit = .ShrinkToFit
				End If
				If .MergeCellsDefined Then
					ucAlign.MergeCells = .MergeCells
				End If
				If .OrientationDefined Then
					ucAlign.Orientation = .Orientation
				End If

			End With
		End If
	End Sub


	''' <summary>
	''' Same pattern as alignment, applied to the font properties read from the range's IFont.
	''' </summary>
	Private Sub ApplyFont(ByVal applyToRange As Boolean)
		Dim font As IFont = _selectedRange.Font
		If applyToRange Then
			With ucFont
				If .IsFormatDefined(ucFormatCellsFont.FormatDefinedFlags.Name) Then
					_OutputFields.FontName = ucFont.FontName
				End If

				If .IsFormatDefined(ucFormatCellsFont.FormatDefinedFlags.Size) Then
					_OutputFields.FontSize = ucFont.FontSize
				End If

				If .IsFormatDefined(ucFormatCellsFont.FormatDefinedFlags.Bold) Then
					_OutputFields.FontBold = CInt(ucFont.FontBold)
				End If

				If .IsFormatDefined(ucFormatCellsFont.FormatDefinedFlags.Italic) Then
					_OutputFields.FontItalic = CInt(ucFont.FontItalic)
				End If

				If .IsFormatDefined(ucFormatCellsFont.FormatDefinedFlags.Color) Then
					' Automatic color is stored as the automatic sentinel in ColorIndex, not as a
					' color value, so FontColor is left unassigned in that case.
					If .FontAutoColor Then
						_OutputFields.ColorIndex = COLOR_INDEX_AUTOMATIC
					Else
						_OutputFields.FontColor = CType(.FontColor, SpreadsheetGear.Drawing.Color)
					End If
				End If

				If .IsFormatDefined(ucFormatCellsFont.FormatDefinedFlags.Underline) Then
					_OutputFields.FontUnderline = .Underline
				End If

				If .IsFormatDefined(ucFormatCellsFont.FormatDefinedFlags.Strikethrough) Then
					_OutputFields.FontStrikeThrough = CInt(.Strikethrough)
				End If

				If .IsFormatDefined(ucFormatCellsFont.FormatDefinedFlags.Superscript) Then
					_OutputFields.Superscript = CInt(.Superscript)
				End If

				If .IsFormatDefined(ucFormatCellsFont.FormatDefinedFlags.Subscript) Then
					_OutputFields.Subscript = CInt(.Subscript)
				End If
			End With
		Else
			With font
				' Defined mask for the font control, built the same way as the alignment mask.
				ucFont.FormatDefined = CType(CShort(If(.NameDefined, ucFormatCellsFont.FormatDefinedFlags.Name, 0) _
																 Or If(.SizeDefined, ucFormatCellsFont.FormatDefinedFlags.Size, 0) _
																 Or If(.BoldDefined, ucFormatCellsFont.FormatDefinedFlags.Bold, 0) _
																 Or If(.ItalicDefined, ucFormatCellsFont.FormatDefinedFlags.Italic, 0) _
																 Or If(.ColorDefined, ucFormatCellsFont.FormatDefinedFlags.Color, 0) _
																 Or If(.UnderlineDefined, ucFormatCellsFont.FormatDefinedFlags.Underline, 0) _
																 Or If(.StrikethroughDefined, ucFormatCellsFont.FormatDefinedFlags.Strikethrough, 0) _
																 Or If(.SuperscriptDefined, ucFormatCellsFont.FormatDefinedFlags.Superscript, 0) _
																 Or If(.SubscriptDefined, ucFormatCellsFont.FormatDefinedFlags.Subscript, 0)), ucFormatCellsFont.FormatDefinedFlags)

				' An explicit color is shown when the color is defined and either its index is not
				' automatic or its theme color is not -1. Every other case, including an undefined
				' color, shows the control as automatic.
				If (.ColorDefined) AndAlso (Not (.ColorIndex = COLOR_INDEX_AUTOMATIC) Or Not (CInt(.ThemeColor) = -1)) Then
					ucFont.FontColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(.Color)
				Else
					ucFont.FontAutoColor = True
				End If

				If .NameDefined Then
					ucFont.FontName = .Name
				End If
				If .SizeDefined Then
					ucFont.FontSize = .Size
				End If

				' When bold and italic are both defined and both on, the control gets the combined
				' bold-italic setting instead of the two separate ones.
				If .ItalicDefined AndAlso .BoldDefined AndAlso .Bold AndAlso .Italic Then
					ucFont.FontBoldItalic = True
				Else
					If .BoldDefined Then
						ucFont.FontBold = .Bold
					End If
					If .ItalicDefined Then
						ucFont.FontItalic = .Italic
					End If
				End If

				If .UnderlineDefined Then
					ucFont.Underline = .Underline
				End If
				If .StrikethroughDefined Then
					ucFont.Strikethrough = .Strikethrough
				End If
				If .SuperscriptDefined Then
					ucFont.Superscript = .Superscript

				End If
				If .SubscriptDefined Then
					ucFont.Subscript = .Subscript

				End If

			End With
		End If
	End Sub

	''' <summary>
	''' Fill values come from the range's IInterior when loading and go to OutputFields when
	''' collecting.
	''' </summary>
	Private Sub ApplyFill(ByVal applyToRange As Boolean)

		Dim inte As IInterior = _selectedRange.Interior
		If applyToRange Then
			With ucFill
				If .IsFormatDefined(ucFormatCellsFill.FormatDefinedFlags.Pattern) Then
					_OutputFields.PatternStyle = ucFill.PatternStyle
				End If

				If .IsFormatDefined(ucFormatCellsFill.FormatDefinedFlags.Color) Then
					' An automatic background becomes the none sentinel when the pattern style is
					' 0, and the automatic sentinel for any other style. Example: style 0 with
					' auto checked writes -2, while a nonzero style writes -1.
					If .BackgroundAutoColor Then
						If CInt(.PatternStyle) = 0 Then
							_OutputFields.BackColorIndex = COLOR_INDEX_NONE
						Else
							' Pattern is solid.
							_OutputFields.BackColorIndex = COLOR_INDEX_AUTOMATIC
						End If
					Else
						_OutputFields.BackColor = ucFill.BackgroundColor
					End If
				End If

				If .IsFormatDefined(ucFormatCellsFill.FormatDefinedFlags.PatternColor) Then
					' Pattern color follows the same rule, still keyed on the pattern style.
					If .PatternAutoColor Then
						If CInt(.PatternStyle) = 0 Then
							_OutputFields.PatternColorIndex = COLOR_INDEX_NONE
						Else
							_OutputFields.PatternColorIndex = COLOR_INDEX_AUTOMATIC
						End If
					Else
						_OutputFields.PatternColor = ucFill.PatternColor
					End If
				End If
			End With

		Else
			With inte
				' Mask built from three defined flags; the None in the last branch contributes
				' nothing, the same as the 0 in the first two.
				ucFill.FormatDefined = CType(CType(If(.PatternDefined, ucFormatCellsFill.FormatDefinedFlags.Pattern, 0) _
					Or If(.ColorDefined, ucFormatCellsFill.FormatDefinedFlags.Color, 0) _
					Or If(.PatternColorDefined, ucFormatCellsFill.FormatDefinedFlags.PatternColor, ucFormatCellsFill.FormatDefinedFlags.None), Short), ucFormatCellsFill.FormatDefinedFlags)


				If .PatternDefined Then
					ucFill.PatternStyle = .Pattern
				End If

				If .ColorDefined Then
					' Both sentinels load as automatic. A range with index -2 therefore shows
					' auto, and is written back as -2 only if the pattern style is 0.
					If .ColorIndex = COLOR_INDEX_AUTOMATIC Or .ColorIndex = COLOR_INDEX_NONE Then
						ucFill.BackgroundAutoColor = True
					Else
						ucFill.BackgroundColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(.Color)
					End If
				End If

				If .PatternColorDefined Then
					If .PatternColorIndex = COLOR_INDEX_AUTOMATIC Or .PatternColorIndex = COLOR_INDEX_NONE Then
						ucFill.PatternAutoColor = True
					Else
						ucFill.PatternColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(.PatternColor)
					End If
				End If
			End With
		End If
	End Sub


	''' <summary>
	''' Protection uses two tri-state checkboxes on the dialog itself. Indeterminate stands for a
	''' value the range does not report as defined, and an indeterminate box is left out of the
	''' output.
	''' </summary>
	Private Sub ApplyProtection(ByVal applyToRange As Boolean)

		With _selectedRange
			If applyToRange Then
				If chkLocked.CheckState <> System.Windows.Forms.CheckState.Indeterminate Then
					_OutputFields.Locked = CInt(chkLocked.Checked)
				End If

				If chkHidden.CheckState <> System.Windows.Forms.CheckState.Indeterminate Then
					_OutputFields.FormulaHidden = CInt(chkHidden.Checked)
				End If

			Else
				If .LockedDefined Then
					chkLocked.Checked = .Locked
				Else
					chkLocked.CheckState = System.Windows.Forms.CheckState.Indeterminate
				End If

				If .FormulaHiddenDefined Then
					chkHidden.Checked = .FormulaHidden
				Else
					chkHidden.CheckState = System.Windows.Forms.CheckState.Indeterminate
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' Visits eight borders. Position i in this array is the slot index for both the border control
	''' and OutputFields.BorderInfo, so this order has to match the control's layout.
	''' </summary>
	Private Sub ApplyBorder(ByVal applyToRange As Boolean)
		Dim bordind As BordersIndex() = {CType(5, BordersIndex), CType(6, BordersIndex), CType(2, BordersIndex), _
																		CType(1, BordersIndex), CType(3, BordersIndex), CType(7, BordersIndex), CType(4, BordersIndex), _
																		CType(0, BordersIndex)}

		For i As Integer = 0 To bordind.Count - 1
			SetBorder(_selectedRange, bordind(i), i, applyToRange)
		Next  'i

	End Sub


	''' <summary>
	''' Reads or writes one border. The LineSample defined bits are 1 for line style, 2 for color
	''' and 4 for weight, as the load branch below assigns them.
	''' </summary>
	Private Sub SetBorder(ByVal rng As IRange, ByVal bi As BordersIndex, ByVal i As Integer, ByVal applyToRange As Boolean)

		Dim br As IBorder = rng.Borders(bi)

		Dim currBorder As LineComboBox.LineSample = New LineComboBox.LineSample()

		With br
			If applyToRange Then
				currBorder = ucBorder.getBorder(i)

				' Nothing is written for a border whose line style is undefined. With a defined
				' nonzero style, color and weight each follow their own bit. Example:
				' FormatDefined = 5 with a nonzero style writes style and weight but not color,
				' while style 0 writes only the index and style.
				If IsFlagSet(CShort(currBorder.FormatDefined), 1) Then

					_OutputFields.BorderInfo(i).BordersIndex = bi
					_OutputFields.BorderInfo(i).LineStyle = currBorder.LineStyle

					If CInt(currBorder.LineStyle) <> 0 Then
						If IsFlagSet(CShort(currBorder.FormatDefined), 2) Then
							_OutputFields.BorderInfo(i).LineColor = currBorder.LineColor
						End If

						If IsFlagSet(CShort(currBorder.FormatDefined), 4) Then
							_OutputFields.BorderInfo(i).LineWeight = currBorder.LineWeight
						End If
					End If
				End If

			Else
				' The control's automatic-color flag is true when the border's ColorIndex equals
				' the automatic sentinel.
				currBorder = New LineComboBox.LineSample(.LineStyle, SpreadsheetGear.Drawing.Color.GetDrawingColor(.Color), .ColorIndex = COLOR_INDEX_AUTOMATIC, .Weight)

				currBorder.FormatDefined = CType(CShort(If(.ColorDefined, 2, 0) Or If(.LineStyleDefined, 1, 0) Or If(.WeightDefined, 4, 0)), LineComboBox.LineSample.FormatDefinedFlags)

				ucBorder.setBorder(i, currBorder)
			End If
		End With
	End Sub


	''' <summary>
	''' Same as ApplyNumber but without a format type. It writes the same Numberformat output field
	''' as the number tab, so when both tabs were visited, the date tab (collected later on OK) wins
	''' if its format is defined.
	''' </summary>
	Private Sub ApplyDateFormat(ByVal applyToRange As Boolean)
		With _selectedRange
			If applyToRange Then
				If ucDate.NumberFormatDefined Then
					_OutputFields.Numberformat = ucDate.NumberFormat
				End If
			Else
				ucDate.NumberFormatDefined = .NumberFormatDefined
				If .NumberFormatDefined Then
					ucDate.NumberFormat = .NumberFormat
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' Only the current tab is validated here, because the tab-changing handler validates each tab
	''' before it can be left. Visited categories are then collected in a fixed order. An exception
	''' is passed to MyError, and Close is skipped.
	''' </summary>
	Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
		Try
			If Not ValidateFormat(CType(tabControl1.SelectedTabPage.Tag, CategoryFlags)) Then
				Return
			End If

			' enumerate CategoryFlags to only enumerate when Enum value > zero
			Dim cat As CategoryFlags() = {CategoryFlags.Number, CategoryFlags.Alignment, CategoryFlags.Font, CategoryFlags.Border, CategoryFlags.Fill, CategoryFlags.Protection, CategoryFlags.DateFormats}
			For i As Integer = 0 To cat.Length - 1
				If IsFlagSet(CShort(_initializedCategories), CShort(cat(i))) Then
					ApplyCategory(cat(i), True)
				End If
			Next  'i

			Me.DialogResult = DialogResult.OK
			Me.Close()
		Catch ex As Exception
			MyError(ex, True)
		End Try
	End Sub

	''' <summary>
	''' Cancel returns without collecting anything, so OutputFields keeps its initial values.
	''' </summary>
	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		Me.DialogResult = DialogResult.Cancel
		Me.Close()
	End Sub

	''' <summary>
	''' Validates the outgoing tab and cancels the switch if it fails. On the first visit to the
	''' incoming tab, its control is initialized, then loaded from the range, and the category is
	''' marked. Later visits keep whatever the user has edited.
	''' </summary>
	Private Sub tabControl1_SelectedTabPageChanging(ByVal sender As Object, ByVal e As TabPageChangingCancelEventArgs) Handles tabControl1.SelectedTabPageChanging

		If tabControl1.SelectedTabPage IsNot Nothing Then
			If Not ValidateFormat(CType(tabControl1.SelectedTabPage.Tag, CategoryFlags)) Then
				e.Cancel = True
				Return
			End If
		End If
		If e.NewValue IsNot Nothing Then
			Dim cat As CategoryFlags = CType(e.NewValue.Tag, CategoryFlags)
			'initialize and apply the first time.
			If Not IsFlagSet(CShort(_initializedCategories), CShort(cat)) Then
				InitializeCategory(cat)
				ApplyCategory(cat, False)
				_initializedCategories = _initializedCategories Or cat
			End If
		End If
	End Sub

	''' <summary>
	''' Only the number and font tabs have checks; every other category passes.
	''' </summary>
	Private Function ValidateFormat(ByVal cat As CategoryFlags) As Boolean
		Select Case cat
			Case CategoryFlags.Number
				Return ucNumber.ValidateFormat()
			Case CategoryFlags.Font
				Return ucFont.ValidateFormat()
			Case Else
				Return True
		End Select
	End Function

	''' <summary>
	''' Fallback selection picks the first visible tab, which is the first enabled one in array
	''' order.
	''' </summary>
	Private Sub FormatCellsDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
		' set the initially selected tab page if it wasn't set at load time (due to IsShown being false).
		If tabControl1.SelectedTabPage Is Nothing Then
			tabControl1.SelectedTabPage = (From t As TabPage In tabControl1.TabPages Where t.Visible).FirstOrDefault
		End If
	End Sub
End Class
End Namespace
