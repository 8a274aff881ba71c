' Extends the SpreadsheetGear workbook view so that cells described by a PMControl are edited
' through a Windows Forms control laid over the active cell, not through the grid's own editor.
' Typed keys and F2 (when Behavior.OwnEdit is set) and mouse clicks call CreateMyControl. It picks
' the control type, fills it from the PMControl and ValidationListAddress, places it with
' RepaintTextBox and wires its handlers. Pressing Enter or Tab, or leaving the control, runs
' MyControlLostFocus, which compares the edited value with the stored one and raises MyEndEdit;
' CancelEditMode then removes and disposes the control. Cell drag and drop is driven by the
' delegates in ViewBehavior and shows a marker panel where the drop will land, and tree nodes
' moved inside the tree editor are saved back into the PMControl as code;parent pairs.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports ProMoPlus.Common


<System.ComponentModel.ToolboxItem(False)>
Public Class MyWorkbookView
	Inherits WorkbookView

	Public Event ButtonClick(ByVal buttonName As String)
	Public Event CheckStateChanged(ByVal name As String, ByVal rng As IRange, ByVal checked As Boolean)
	Public Event TextBoxDoubleClick(ByVal rng As IRange)
	Public Event ListBoxDoubleClick(ByVal rng As IRange)
	Public Event TreeViewMouseDown(ByVal rng As IRange, ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
	Public Event TreeViewKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
	Public Event TreeViewDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs, ByVal PMctl As PMControl)
	Public Event TreeViewAfterSelect(ByVal rng As IRange, ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
	''' <summary>
	''' Handlers set completed to True to accept the drop; OnDragDrop leaves the drop effect in
	''' place only in that case, otherwise it reports DragDropEffects.None to the drag source.
	''' </summary>
	Public Event MyDragDrop(ByVal sender As MyWorkbookView, ByVal data As System.Windows.Forms.IDataObject, ByVal range As IRange, ByRef completed As Boolean)
	''' <summary>
	''' The myEventParams events let the host veto or take over default handling: OnMouseWheel and
	''' OnKeyUp read back the handled flag after raising.
	''' </summary>
	Public Event MyMouseWheel(ByVal sender As MyWorkbookView, ByVal e As myEventParams)
	Public Event MyDelete(ByVal sender As MyWorkbookView, ByVal e As myEventParams)
	Public Event MyEndEdit(ByVal sender As MyWorkbookView, ByVal e As myEventParams)
	Public Event MySearchNext(ByVal sender As MyWorkbookView, ByVal e As myEventParams)
	Public Event MyArrowHandling(ByVal sender As MyWorkbookView, ByVal e As myEventParams)
	Public Event MyFinalEdit(ByVal sender As MyWorkbookView, ByVal e As myEventParams)
	Public Event MyDoubleClick(ByVal sender As MyWorkbookView, ByVal e As myEventParams)
	Public Event MyDragDropCompleted(ByVal sender As MyWorkbookView, ByVal e As System.Windows.Forms.DragDropEffects)

	''' <summary>
	''' Called by OnMouseDown to build the data for a drag that starts on a draggable cell.
	''' </summary>
	Public Delegate Function DragObject() As System.Windows.Forms.DataObject
	''' <summary>
	''' Receives the cell under the cursor at mouse down and returns whether a drag may start from
	''' it.
	''' </summary>
	Public Delegate Function DragableObject(ByVal SelectedRange As IRange) As Boolean
	''' <summary>
	''' Chosen by the DropableDestination delegate; Above, Below and HorizontalMiddle cover the
	''' target cell with the marker, while Left and Right draw a thin vertical bar.
	''' </summary>
	Public Enum DropPosition As Integer
		Above = 0
		Below = 1
		HorizontalMiddle = 2
		Left = 3
		Right = 4
	End Enum
	''' <summary>
	''' Returns True to accept a drop on the given cell and reports through the ByRef argument where
	''' the marker should be drawn; OnDropableDestination passes in an uninitialised DropPosition,
	''' so the default is Above unless the delegate sets it.
	''' </summary>
	Public Delegate Function DropableDestination(ByVal data As System.Windows.Forms.IDataObject, ByVal selection As IRange, ByRef PositionToDrop As DropPosition) As Boolean

	''' <summary>
	''' Switches that the host sets through SetBehavior. OwnEdit routes keys and clicks to the
	''' overlay editors, NoDoubleClick suppresses double clicks, OwnMouseWheel and OwnArrowHandling
	''' hand those inputs to the host, and the three delegates drive drag and drop; a delegate left
	''' as Nothing turns its feature off.
	''' </summary>
	Public Class ViewBehavior
		Public OwnEdit As Boolean = False
		Public NoDoubleClick As Boolean = False
		Public OwnMouseWheel As Boolean = False
		Public OwnArrowHandling As Boolean = False
		Public OnDropableDestination As DropableDestination = Nothing
		Public OnDragableObject As DragableObject = Nothing
		Public GetDragObject As DragObject = Nothing
	End Class
	''' <summary>
	''' Event payload shared by the My* events: handled and cancel flow back from the handler, range
	''' and deltarows describe the input, and values collects the new values committed by
	''' MyControlLostFocus.
	''' </summary>
	Public Class myEventParams
		Public handled As Boolean = False
		Public range As IRange = Nothing
		Public deltarows As Integer = 0
		Public keyeventargs As KeyEventArgs = Nothing
		Public cancel As Boolean = False
		Public entry As String = ""
		Public values As New List(Of Object)
	End Class

	''' <summary>
	''' ListBox entry that keeps the stored code next to the displayed text; ToString returns the
	''' text so the ListBox shows it, and ListBox_KeyUp removes by Code.
	''' </summary>
	Private Structure ListBoxItem
		Public Code As Object
		Public Value As String
		Public Sub New(ByVal code As Object, ByVal value As String)
			Me.Code = code
			Me.Value = value
		End Sub
		Public Overrides Function ToString() As String
			Return Value
		End Function
	End Structure

	''' <summary>
	''' True between EnterEditMode in CreateMyControl and LeaveEditMode; CreateMyControl refuses to
	''' open a second editor while it is set, and RepaintTextBox only positions the editor while it
	''' is set.
	''' </summary>
	Private _editMode As Boolean = False
	''' <summary>
	''' Remembers whether the open editor was created read-only, so that MyControlLostFocus commits
	''' nothing unless the PMControl is enabled for old versions.
	''' </summary>
	Private _readOnlyMode As Boolean = False
	Private _enabledEditMode As Boolean = True
	Private myEditControl As Control
	Private myEditFont As Font = Nothing
	''' <summary>
	''' Set only while OnKeyPress calls CreateMyControl, so that the text box starts with the typed
	''' character instead of the stored code.
	''' </summary>
	Private typedEntry As Boolean = False

	''' <summary>
	''' Guard against re-entering RepaintTextBox while it is already moving and resizing the editor.
	''' </summary>
	Private RepaintBusy As Boolean = False
	Private Behavior As New MyWorkbookView.ViewBehavior
	''' <summary>
	''' Set on a double click in OnMouseDown and consumed by OnMouseUp, which then raises
	''' MyDoubleClick once.
	''' </summary>
	Private DoubleClicked As Boolean = False

	Public PMControls As Dictionary(Of String, PMControl)
	''' <summary>
	''' Per control name, maps each stored code to its display text; combo and checked-list editors
	''' show the texts and MyControlLostFocus maps the chosen text back to its code.
	''' </summary>
	Public ValidationListAddress As New Dictionary(Of String, Dictionary(Of String, String))

	Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' Sets up the drop marker panel and turns off the built-in menus, explorers and edit commands;
	''' this runs from SetBehavior, not from the constructor, so drop support and the marker exist
	''' only after SetBehavior is called.
	''' </summary>
	Private Sub MyInit()
		With ShiftPanel
			.Visible = False
			.AllowDrop = False
			.BorderStyle = BorderStyle.FixedSingle
			.BackColor = System.Drawing.Color.Transparent
			' The marker image is read from an embedded resource of this assembly; if the resource
			' name does not match, the stream is Nothing and the Bitmap constructor throws.
			.BackgroundImage = New Bitmap(Me.GetType().Assembly.GetManifestResourceStream("ProMoPlus.Apps.dropHere.png"))
			.BackgroundImageLayout = ImageLayout.Center
		End With
		Me.Controls.Add(ShiftPanel)
		Me.ContextMenu = Nothing 'Quelle des Problems mit den Rahmenabzügen der Zellen
		Me.ContextMenuStrip = Nothing
		Me.AllowDrop = True
		Me.AllowChartExplorer = False
		Me.AllowEditCommands = False
		Me.AllowRangeExplorer = False
		Me.AllowShapeExplorer = False
		Me.AllowWorkbookDesigner = False
		Me.AllowWorkbookExplorer = False
	End Sub
	''' <summary>
	''' Replaces the whole behaviour object and re-runs MyInit, which adds ShiftPanel to Controls
	''' again on each call.
	''' </summary>
	Public Sub SetBehavior(ByVal behavior As ViewBehavior)
		Me.Behavior = behavior
		MyInit()
	End Sub
	Public Function GetBehavior() As ViewBehavior
		Return Me.Behavior
	End Function

	''' <summary>
	''' Changing the value always closes an open editor through CancelEditMode, so an edit in
	''' progress is discarded without raising MyEndEdit.
	''' </summary>
	Public Property EnabledEditMode() As Boolean
		Get
			Return _enabledEditMode
		End Get
		Set(ByVal Value As Boolean)
			CancelEditMode()
			_enabledEditMode = Value
		End Set
	End Property
	''' <summary>
	''' With OwnMouseWheel set, the wheel is turned into a row count for the host; the base view
	''' scrolls only when the host leaves handled False.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()>
	Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
		Try
			' While an editor is open, or when the vertical scroll bar is hidden, the wheel does
			' nothing at all, so the overlay cannot drift away from its cell.
			If _editMode OrElse Not Me.ActiveWorkbook.WindowInfo.DisplayVerticalScrollBar Then Exit Sub
			If Behavior.OwnMouseWheel Then
				' One wheel notch is 120, giving three rows per notch with the sign flipped so
				' that rolling forward scrolls up: Delta 120 gives -3 and Delta -240 gives 6,
				' while a half notch of 60 rounds to 0 under CInt.
				Dim delta As Integer = CInt(e.Delta / 120)
				delta *= -3
				Dim myEvent As New myEventParams
				myEvent.deltarows = delta
				RaiseEvent MyMouseWheel(Me, myEvent)
				If Not myEvent.handled Then MyBase.OnMouseWheel(e)
			Else
				MyBase.OnMouseWheel(e)
			End If
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, False, "")
		End Try
	End Sub
	''' <summary>
	''' With OwnEdit set, F2 opens the overlay editor on an unlocked cell, Enter is swallowed so the
	''' grid does not move the selection, and F5 is marked handled; other keys go to the base view.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()>
	Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
		Try
			If Behavior.OwnEdit Then
				Select Case e.KeyCode
					Case Keys.F2
						If Me.ActiveCell.Locked Then Exit Sub
						If EnabledEditMode Then
							Dim Text As String = Me.ActiveCell.Text
							Dim entry As PMControl = PMDesc.GetPMControl(Me.ActiveCell)
							CreateMyControl(Text, False)
						End If
						Exit Sub
					Case Keys.Enter
						Exit Sub
					Case Keys.F5
						e.Handled = True
						Exit Sub
				End Select
			End If
			MyBase.OnKeyDown(e)
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, False, "")
		End Try
	End Sub
	''' <summary>
	''' With OwnEdit set and editing disabled, no key-up reaches the base view. Delete raises
	''' MyDelete for the current selection and falls through to the base view only when the host
	''' leaves handled False.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()>
	Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
		Try
			If Behavior.OwnEdit Then
				If Not EnabledEditMode Then Exit Sub
				Select Case e.KeyCode
					Case Keys.Delete
						Dim myEvent As New myEventParams
						myEvent.range = Me.RangeSelection
						RaiseEvent MyDelete(Me, myEvent)
						If myEvent.handled Then Exit Sub
					Case Keys.F2
						Exit Sub
					Case Keys.Enter
						Exit Sub
				End Select
			End If
			MyBase.OnKeyUp(e)
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, False, "")
		End Try
	End Sub
	''' <summary>
	''' With OwnEdit set, Enter, Tab and the listed control characters are swallowed; any other
	''' character on an unlocked cell opens the editor seeded with that character instead of
	''' reaching the grid.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()>
	Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
		Try
			If Behavior.OwnEdit Then
				Select Case e.KeyChar
					Case Chr(13)
						Exit Sub
					Case Chr(25), Chr(27)
						Exit Sub
					Case ControlChars.Tab
						Exit Sub
					Case Else
						If Me.ActiveCell.Locked Then Exit Sub
						If EnabledEditMode Then
							Dim entry As PMControl = PMDesc.GetPMControl(Me.ActiveCell)
							typedEntry = True
							CreateMyControl(e.KeyChar, False)
							typedEntry = False
						End If
						Exit Sub
				End Select
			End If
			MyBase.OnKeyPress(e)
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, False, "")
		End Try
	End Sub

	''' <summary>
	''' Builds the overlay editor for the active cell. The first Select creates the control for the
	''' PMControl type, the second fills it, then it takes the cell font scaled by zoom and the cell
	''' colours, is positioned, added and focused, and only then are its handlers attached. Any
	''' exception cancels edit mode and is reported.
	''' </summary>
	Private Sub CreateMyControl(ByVal text As String, ByVal isReadOnly As Boolean)
		Try
			If Not _editMode Then
				Dim myTextBox As TextBox = Nothing
				Dim myComboBox As ComboBox = Nothing
				Dim myListBox As ListBox = Nothing
				Dim myCheckBox As CheckBox = Nothing
				Dim myCalendarBox As DateTimePicker = Nothing
				Dim myCheckedListBox As CheckedListBox = Nothing
				Dim myTreeView As TreeView = Nothing

				Dim PMctl As PMControl = PMDesc.GetPMControl(Me.ActiveCell)
				' Leaves when the cell has no PMControl. In read-only mode it also leaves when the
				' control has nothing to show (it is empty, its code is an empty string, or its
				' code is a Date equal to the date literal here), unless it is a hyperlink.
				If PMctl Is Nothing OrElse (isReadOnly AndAlso (Not (Not PMctl.IsEmpty AndAlso Not String.IsNullOrEmpty(CStr(PMctl.Code)) AndAlso (Not TypeOf PMctl.Code Is Date OrElse CDate(PMctl.Code) <> #1/1/1900#)) AndAlso Not PMctl.IsHyperlink)) Then
					Exit Sub
				End If

				' A read-only editor is always a plain TextBox unless the PMControl is enabled for
				' old versions, in which case its real type is used and the following settings
				' keep it editable.
				Dim type As PMControlType = If(isReadOnly AndAlso Not PMctl.IsEnabledForOldVersions, PMControlType.TEXTBOX, PMctl.Type)
				Dim showScrollBar As Boolean = (type = PMControlType.TEXTBOX AndAlso PMctl.ColumnType = PMColumnType.type_varchar)
				_readOnlyMode = isReadOnly

				Select Case type
					Case PMControlType.TEXTBOX
						myTextBox = New TextBox
						myEditControl = myTextBox
						With myTextBox
							Select Case ActiveCell.HorizontalAlignment
								Case HAlign.Left, HAlign.Center, HAlign.Right
									.TextAlign = CType(CommonUtility.String2Enum(GetType(System.Windows.Forms.HorizontalAlignment), ActiveCell.HorizontalAlignment.ToString, 0), System.Windows.Forms.HorizontalAlignment)
								Case Else
									.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
							End Select
							.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
							.Multiline = True
							.WordWrap = False
							.AcceptsReturn = True
							.AcceptsTab = True
							If Not _readOnlyMode AndAlso PMctl.Size > 0 Then .MaxLength = PMctl.Size
							.ScrollBars = If(PMctl.Type = PMControlType.TEXTBOX AndAlso PMctl.ColumnType = PMColumnType.type_varchar, System.Windows.Forms.ScrollBars.Both, System.Windows.Forms.ScrollBars.None)
							.ReadOnly = isReadOnly AndAlso Not PMctl.IsEnabledForOldVersions
						End With
					Case PMControlType.MULTIPLELIST
						myListBox = New ListBox
						myEditControl = myListBox
						With myListBox
							.BorderStyle = BorderStyle.FixedSingle
						End With
					Case PMControlType.CALENDAR
						myCalendarBox = New DateTimePicker()
						myEditControl = myCalendarBox
						myCalendarBox.Format = DateTimePickerFormat.Short
						myCalendarBox.Enabled = Not isReadOnly
					Case PMControlType.CHECKBOX
						myCheckBox = New CheckBox
						myEditControl = myCheckBox
						myCheckBox.Enabled = Not isReadOnly
					Case PMControlType.COMBOLIST
						myComboBox = New ComboBox
						myEditControl = myComboBox
						With myComboBox
							.DropDownStyle = ComboBoxStyle.DropDownList
							.Enabled = Not isReadOnly OrElse PMctl.IsEnabledForOldVersions
						End With
					Case PMControlType.CHECKEDLISTBOX
						myCheckedListBox = New CheckedListBox
						myEditControl = myCheckedListBox
						With myCheckedListBox
							.BorderStyle = BorderStyle.FixedSingle
							.CheckOnClick = True
						End With
					Case PMControlType.TREEVIEW
						myTreeView = New TreeView
						myTreeView.Tag = PMctl
						myTreeView.AllowDrop = True
						myEditControl = myTreeView
				End Select
				Dim alVals As List(Of String) = Nothing
				' When the control name has no entry, alVals stays Nothing; the combo and
				' checked-list branches then throw and the catch closes edit mode.
				If ValidationListAddress.ContainsKey(PMctl.ControlName) Then alVals = ValidationListAddress(PMctl.ControlName).Values.ToList
				Select Case type
					Case PMControlType.TEXTBOX 'Ok
						Dim txt As String = CStr(PMctl.Code)
						' Percentages are stored as fractions and edited as whole numbers: a
						' stored code of 0.25 is shown as 25, and MyControlLostFocus divides by
						' 100 again on commit.
						If Not isReadOnly AndAlso PMctl.IsPercentage AndAlso (PMctl.ColumnType = PMColumnType.type_float OrElse PMctl.ColumnType = PMColumnType.type_integer) Then
							Dim s As Double
							If Double.TryParse(txt, s) Then
								txt = CStr(s * 100)
							End If
						End If
						' A read-only editor shows the cell's formatted text and a typed start
						' shows the typed character; F2 and clicks show the stored code.
						myTextBox.Text = If(isReadOnly OrElse typedEntry, text, txt)
					Case PMControlType.COMBOLIST 'Ok
						myComboBox.Items.AddRange(alVals.ToArray)
						myComboBox.SelectedItem = PMctl.Value

					Case PMControlType.CHECKEDLISTBOX 'Ok
						myCheckedListBox.BeginUpdate()
						' Index 0 is always the All entry; CheckedListBox_ItemCheck and
						' MyControlLostFocus rely on that position.
						myCheckedListBox.Items.Add("All")
						myCheckedListBox.Items.AddRange(alVals.ToArray)
						' When the number of stored values equals the list length, everything is
						' selected and only All is ticked: with three list entries and three
						' stored values, just index 0 is checked. The ItemCheck handler is not
						' attached yet, so the other boxes stay unticked.
						If alVals.Count <> PMctl.Values.Count Then
							For j As Integer = 0 To myCheckedListBox.Items.Count - 1
								If PMctl.ContainsValue(myCheckedListBox.Items(j)) Then myCheckedListBox.SetItemChecked(j, True)
							Next
						Else
							myCheckedListBox.SetItemCheckState(0, CheckState.Checked)
						End If

						myCheckedListBox.EndUpdate()
					Case PMControlType.MULTIPLELIST
						myListBox.BeginUpdate()
						For Each value In PMctl.CodesAndValues
							myListBox.Items.Add(New ListBoxItem(value.Key, value.Value))
						Next
						' Selecting the last entry places the selection on the newest item, which
						' is the one a Delete key-up removes first.
						If myListBox.Items.Count > 0 Then myListBox.SelectedIndex = myListBox.Items.Count - 1
						myListBox.EndUpdate()
					Case PMControlType.CALENDAR
						' Without a value, and for project controls holding the date literal
						' compared here, the picker starts at today.
						myCalendarBox.Value = If(PMctl.Value Is Nothing OrElse (PMctl.IsProjectControl AndAlso CDate(PMctl.Value) = #1/1/1900#), Date.Today, CDate(PMctl.Value))
					Case PMControlType.CHECKBOX 'Ok
						myCheckBox.Checked = CBool(PMctl.Value)
					Case PMControlType.TREEVIEW 'OK
						PMctl.LoadTree(myTreeView)
					Case Else
						Exit Sub
				End Select
				Dim style As FontStyle = FontStyle.Regular
				If ActiveCell.Font.Bold Then style = style Or FontStyle.Bold
				If ActiveCell.Font.Italic Then style = style Or FontStyle.Italic
				If ActiveCell.Font.Underline <> UnderlineStyle.None Then style = style Or FontStyle.Underline

				' The cell font size is scaled by the sheet zoom so the editor text matches the
				' grid: 10 pt at 150 % zoom becomes 15 pt.
				Dim size As Single = CSng(ActiveCell.Font.Size)
				size *= Me.ActiveWorksheet.WindowInfo.Zoom / 100

				Dim myFont As New Font(ActiveCell.Font.Name, size, style, GraphicsUnit.Point, 0)
				myEditControl.Font = myFont
				' The font is kept so that CancelEditMode can dispose it together with the
				' control.
				myEditFont = myFont

				' Colours are copied only from filled cells; a transparent cell keeps the
				' control's default colours.
				If ActiveCell.Interior.Color <> Colors.Transparent Then
					myEditControl.BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(ActiveCell.Interior.Color)
					myEditControl.ForeColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(ActiveCell.Font.Color)
				End If
				' Edit mode must be on before RepaintTextBox, which positions nothing while
				' _editMode is False.
				EnterEditMode(_editMode)
				RepaintTextBox()
				Me.Controls.Add(myEditControl)
				myEditControl.Select()
				' Puts the caret after the seeded text, so typing continues behind the first
				' character rather than replacing it.
				If Not myTextBox Is Nothing AndAlso Not isReadOnly AndAlso Not String.IsNullOrEmpty(text) Then
					myTextBox.SelectionStart = myTextBox.Text.Length
				End If

				' Handlers are attached only after the initial values are set; otherwise setting
				' SelectedItem or Checked above would fire the commit handler straight away. For
				' combo boxes and check boxes a value change commits immediately.
				Select Case type
					Case PMControlType.TEXTBOX 'Ok
						AddHandler myTextBox.KeyDown, AddressOf EditKeyDown
						AddHandler myTextBox.LostFocus, AddressOf MyControlLostFocus
						AddHandler myTextBox.DoubleClick, AddressOf TextBox_DoubleClick
						If PMctl.ColumnType = PMColumnType.type_integer Then
							AddHandler myTextBox.KeyPress, AddressOf IntegerTextBoxKeyPress
						End If
						If PMctl.ColumnType = PMColumnType.type_float Then
							AddHandler myTextBox.KeyPress, AddressOf FloatTextBoxKeyPress
						End If

					Case PMControlType.MULTIPLELIST 'OK
						AddHandler myListBox.LostFocus, AddressOf MyControlLostFocus
						AddHandler myListBox.KeyUp, AddressOf ListBox_KeyUp
						AddHandler myListBox.DoubleClick, AddressOf ListBox_DoubleClick
					Case PMControlType.CALENDAR
						AddHandler myCalendarBox.CloseUp, AddressOf MyControlLostFocus
						AddHandler myCalendarBox.KeyDown, AddressOf DateTimePicker_KeyDown
					Case PMControlType.CHECKBOX
						AddHandler myCheckBox.CheckedChanged, AddressOf MyControlLostFocus
						AddHandler myCheckBox.LostFocus, AddressOf MyControlLostFocus

					Case PMControlType.COMBOLIST
						AddHandler myComboBox.SelectedIndexChanged, AddressOf MyControlLostFocus
						AddHandler myComboBox.LostFocus, AddressOf MyControlLostFocus

					Case PMControlType.CHECKEDLISTBOX 'Ok
						AddHandler myCheckedListBox.ItemCheck, AddressOf CheckedListBox_ItemCheck
						AddHandler myCheckedListBox.LostFocus, AddressOf MyControlLostFocus
					Case PMControlType.TREEVIEW
						AddHandler myTreeView.LostFocus, AddressOf MyControlLostFocus
						AddHandler myTreeView.KeyUp, AddressOf TreeView_KeyUp
						AddHandler myTreeView.AfterSelect, AddressOf TreeView_AfterSelect
						AddHandler myTreeView.DragDrop, AddressOf TreeView_DragDrop
						AddHandler myTreeView.DragEnter, AddressOf TreeView_DragEnter
						AddHandler myTreeView.DragOver, AddressOf TreeView_DragOver
						AddHandler myTreeView.MouseDown, AddressOf TreeView_MouseDown
						AddHandler myTreeView.MouseUp, AddressOf TreeView_MouseUp
						AddHandler myTreeView.ItemDrag, AddressOf TreeView_ItemDrag
				End Select
			End If
		Catch ex As Exception
			CancelEditMode()
			CommonUtility.HandleGeneralError(ex, False, "")
		End Try
	End Sub


	''' <summary>
	''' Computes the on-screen rectangle of the active cell's merge area, corrected for scrolling
	''' and frozen or split panes, and moves the editor there. It is clipped to the view so that it
	''' stops before a visible scroll bar.
	''' </summary>
	Public Sub RepaintTextBox()
		If _editMode And Not RepaintBusy Then
			Try
				Dim row As Integer = ActiveCell.Row
				Dim col As Integer = ActiveCell.Column

				RepaintBusy = True
				Dim scrollRow As Integer
				Dim scrollCol As Integer

				' The scroll position comes from the pane that scrolls in both directions: the
				' window itself with one pane, pane 1 with two and pane 3 with four. Other pane
				' counts leave both values at zero.
				Select Case ActiveWorksheet.WindowInfo.Panes.Count
					Case 1
						scrollRow = ActiveWorksheet.WindowInfo.ScrollRow
						scrollCol = ActiveWorksheet.WindowInfo.ScrollColumn
					Case 2
						scrollRow = ActiveWorksheet.WindowInfo.Panes(1).ScrollRow
						scrollCol = ActiveWorksheet.WindowInfo.Panes(1).ScrollColumn
					Case 4
						scrollRow = ActiveWorksheet.WindowInfo.Panes(3).ScrollRow
						scrollCol = ActiveWorksheet.WindowInfo.Panes(3).ScrollColumn
				End Select

				Dim splitRow As Integer = ActiveWorksheet.WindowInfo.SplitRows
				Dim splitCol As Integer = ActiveWorksheet.WindowInfo.SplitColumns

				Dim scrollLeft As Double
				Dim scrollTop As Double
				Dim splitLeft As Double
				Dim splitTop As Double

				Dim left As Double, right As Double, top As Double, bottom As Double
				RangeToLocation(row, col, left, top)
				' The far corner is the top-left of the cell just past the merge area, so a 2-by-3
				' merge starting at row 4, column 1 measures to row 6, column 4.
				RangeToLocation(row + ActiveCell.MergeArea.RowCount, col + ActiveCell.MergeArea.ColumnCount, right, bottom)

				RangeToLocation(scrollRow, scrollCol, scrollLeft, scrollTop)
				RangeToLocation(splitRow, splitCol, splitLeft, splitTop)

				' Cells in front of the split are not scrolled, so both offsets are dropped for
				' them.
				If (splitRow = 0) Or (row < splitRow) Then
					scrollTop = 0
					splitTop = 0
				End If
				If (splitCol = 0) Or (col < splitCol) Then
					scrollLeft = 0
					splitLeft = 0
				End If

				If _editMode Then
					Dim Height As Double = bottom - top
					' Width is measured from a left edge clamped at 0, so a cell partly scrolled
					' off to the left still gets an editor that starts at the view edge.
					Dim Width As Double = right - Math.Max(left, 0) + 1
					Dim editorTop As Integer = CInt((top - scrollTop) + splitTop)
					' An editor that would run past the bottom is cut to end at the view edge,
					' less the horizontal scroll bar height when that bar is shown; the right edge
					' is treated the same way.
					If editorTop + Height > Me.Height Then
						Height = Me.Height - editorTop - (If(Me.ActiveWorkbookWindowInfo.DisplayHorizontalScrollBar, SystemInformation.HorizontalScrollBarHeight, 0))
					End If
					Dim editorLeft As Integer = Math.Max(CInt(left - scrollLeft + splitLeft), 0)
					If editorLeft + Width > Me.Width Then
						Width = Me.Width - editorLeft - (If(Me.ActiveWorkbookWindowInfo.DisplayVerticalScrollBar, SystemInformation.VerticalScrollBarWidth, 0))
					End If

					' List editors are made taller than the cell: a checked list gets five cell
					' heights, so a 20-pixel row gives 100 pixels, and a plain list gets 5 extra
					' pixels. A scrolling text box grows by a scroll bar height when it would be
					' too short to show a line and its bar.
					If TypeOf myEditControl Is CheckedListBox Then
						Height *= 5
					ElseIf TypeOf myEditControl Is ListBox Then
						Height += 5
					ElseIf TypeOf myEditControl Is TextBox AndAlso DirectCast(myEditControl, TextBox).ScrollBars = ScrollBars.Both AndAlso Height < myEditControl.Font.Size + SystemInformation.HorizontalScrollBarHeight Then
						Height += SystemInformation.HorizontalScrollBarHeight
					End If

					myEditControl.Location = New System.Drawing.Point(editorLeft, editorTop)
					myEditControl.Size = New System.Drawing.Size(CInt(Width), CInt(Height))
					'TEST Start
					myEditControl.Update()
					'TEST Ende
				End If
			Catch ex As System.Exception
				Throw ex
			Finally
				RepaintBusy = False
			End Try
		End If
	End Sub
	''' <summary>
	''' Key handling inside the overlay text box: Alt+Enter inserts a line break, Tab and Enter
	''' commit, Escape leaves edit mode and disposes the text box without raising MyEndEdit, and
	''' MyFinalEdit is raised after each key down.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub EditKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		Try
			Dim myTextBox As TextBox = DirectCast(sender, TextBox)
			Dim bControlLostFocus As Boolean = False
			If e.Alt AndAlso e.KeyCode = Keys.Enter Then
				myTextBox.SelectedText &= vbCrLf
				e.Handled = True
				Exit Sub
			Else
				Select Case e.KeyCode
					Case Keys.Tab, Keys.Enter
						' Commits through the same path as losing focus, so MyEndEdit is raised
						' only when the value changed; the return value tells whether the commit
						' finished without an exception.
						bControlLostFocus = MyControlLostFocus(sender, Nothing) 'raises the MyEndEditEvent
					Case Keys.Escape
						LeaveEditMode()
						myTextBox.Dispose()
				End Select
			End If
			' After a successful commit, a key from the list is passed to the base view so the
			' grid moves its selection as usual; with OwnArrowHandling set the host does that
			' instead.
			If bControlLostFocus Then
				If Behavior.OwnArrowHandling Then
				Else
					Select Case e.KeyCode
						Case Keys.Tab
							MyBase.OnKeyDown(e)
						Case Keys.Up
							MyBase.OnKeyDown(e)
						Case Keys.Down
							MyBase.OnKeyDown(e)
						Case Keys.Right
							MyBase.OnKeyDown(e)
						Case Keys.Left
							MyBase.OnKeyDown(e)
						Case Keys.PageUp
							MyBase.OnKeyDown(e)
						Case Keys.PageDown
							MyBase.OnKeyDown(e)
						Case Keys.Home
							MyBase.OnKeyDown(e)
						Case Keys.End
							MyBase.OnKeyDown(e)
					End Select
				End If
			End If
			RaiseEvent MyFinalEdit(Me, Nothing)
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, False, "")
		End Try
	End Sub
	''' <summary>
	''' Commits the open editor. Edit mode is left first, so a second call, such as the LostFocus
	''' raised while the control is removed, finds _editMode False and does nothing. The new value
	''' is compared per control type, and MyEndEdit is raised only on a change. The Finally block
	''' always removes the editor. Returns False only when an exception was reported.
	''' </summary>
	Public Function MyControlLostFocus(ByVal sender As Object, ByVal e As EventArgs) As Boolean
		Try
			Dim bChanged As Boolean = False
			If _editMode Then
				LeaveEditMode()
				Dim entry As PMControl = PMDesc.GetPMControl(ActiveCell)
				' Read-only editors commit nothing unless their PMControl is enabled for old
				' versions.
				If Not entry Is Nothing AndAlso Not myEditControl Is Nothing AndAlso (Not _readOnlyMode OrElse entry.IsEnabledForOldVersions) Then
					Dim oldValue As String = If(ActiveCell.Text, String.Empty)
					Dim myEvent As New myEventParams
					myEvent.range = ActiveCell
					If Not entry Is Nothing Then
						Select Case entry.Type
							Case PMControlType.TEXTBOX
								Dim newValue As String = myEditControl.Text
								If entry.IsPercentage AndAlso (entry.ColumnType = PMColumnType.type_float OrElse entry.ColumnType = PMColumnType.type_integer) Then
									Dim s As Double
									If Double.TryParse(newValue, s) Then
										newValue = CStr(s / 100)
									End If
								End If
								' Compares the edited text with the stored code as strings, so a
								' code of 0.25 edited as 25 and divided back gives 0.25 and counts
								' as unchanged.
								If If(entry.Code, String.Empty).ToString <> newValue Then
									bChanged = True
									myEvent.values.Add(newValue)
								End If
							Case PMControlType.CALENDAR
								Dim myCalendarBox As DateTimePicker = DirectCast(myEditControl, DateTimePicker)
								If CDate(entry.Value) <> myCalendarBox.Value Then
									bChanged = True
									myEvent.values.Add(myCalendarBox.Value)
								End If
							Case PMControlType.CHECKBOX
								Dim myCheckBox As CheckBox = DirectCast(myEditControl, CheckBox)
								If CBool(entry.Code) <> myCheckBox.Checked Then
									bChanged = True
									myEvent.values.Add(myCheckBox.Checked)
								End If
							Case PMControlType.COMBOLIST
								Dim myComboBox As ComboBox = DirectCast(myEditControl, ComboBox)
								Dim SelectedItem As String = CStr(myComboBox.SelectedItem)
								' The combo compares display texts with the cell text, then stores
								' the code found for that text; FirstOrDefault gives Nothing when
								' no entry has that text.
								If oldValue <> SelectedItem Then
									bChanged = True
									Dim newValue As String = (From k In ValidationListAddress(entry.ControlName) Where k.Value = SelectedItem Select k.Key).FirstOrDefault
									myEvent.values.Add(newValue)
								End If
							Case PMControlType.CHECKEDLISTBOX
								Dim myCheckedListBox As CheckedListBox = DirectCast(myEditControl, CheckedListBox)
								' A checked list counts as changed when it has a selected item or
								' the control already held codes, so clearing a list that had
								' values is still sent.
								bChanged = myCheckedListBox.SelectedItems.Count <> 0 OrElse entry.Codes.Count <> 0	'FIX 12885
								If bChanged Then
									' Unless All is ticked, each ticked text is mapped back to its
									' code; First throws when a text has no entry. With All
									' ticked, or nothing ticked, a single Nothing is sent.
									If myCheckedListBox.GetItemCheckState(0) <> CheckState.Checked AndAlso myCheckedListBox.CheckedItems.Count > 0 Then
										For Each item As Object In myCheckedListBox.CheckedItems
											Dim newValue As String = (From k In ValidationListAddress(entry.ControlName) Where k.Value = CStr(item) Select k.Key).First
											myEvent.values.Add(newValue)
										Next
									Else
										myEvent.values.Add(Nothing)
									End If
								End If
							Case PMControlType.MULTIPLELIST
								'Handled when removing the item from the listbox
						End Select
						If bChanged Then
							RaiseEvent MyEndEdit(Me, myEvent)
						End If
					End If
				End If
			End If
			Return True
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, False, "")
			Return False
		Finally
			CancelEditMode()
		End Try
	End Function

	''' <summary>
	''' Leaves edit mode and detaches, removes and disposes the editor and its font. The fields are
	''' cleared before Remove and Dispose, so focus events raised during removal find no editor to
	''' commit. Exceptions are ignored.
	''' </summary>
	Public Sub CancelEditMode()
		Try
			LeaveEditMode()
			If Not myEditControl Is Nothing Then
				Dim oldControl As Control = myEditControl
				Dim oldFont As Font = myEditFont
				myEditControl = Nothing
				myEditFont = Nothing
				Me.Controls.Remove(oldControl)
				oldControl.Dispose()
				If Not oldFont Is Nothing Then oldFont.Dispose()
			End If
		Catch
		End Try
	End Sub
	''' <summary>
	''' While a drag moves over the view, the destination delegate decides the effect and draws the
	''' marker; without a delegate the marker is hidden and drops are refused.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()>
	Protected Overrides Sub OnDragOver(ByVal drgevent As System.Windows.Forms.DragEventArgs)
		Try
			If Not EnabledEditMode Then Exit Sub
			Dim left As Double = 0
			Dim top As Double = 0
			If Not Behavior.OnDropableDestination Is Nothing Then
				OnDropableDestination(drgevent, Nothing)
			Else
				ShiftPanel.Visible = False
				drgevent.Effect = DragDropEffects.None
			End If
			MyBase.OnDragOver(drgevent)
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, False, "")
		End Try
	End Sub
	''' <summary>
	''' Marker panel shown during a drag over a valid destination; OnDropableDestination gives it
	''' its size and position.
	''' </summary>
	Private ShiftPanel As New Panel
	''' <summary>
	''' Drag-start rectangle of the system drag size, centred on the mouse-down point, set in
	''' OnMouseDown.
	''' </summary>
	Private dragBoxFromMouseDown As System.Drawing.Rectangle = System.Drawing.Rectangle.Empty
	''' <summary>
	''' Effect granted to an accepted drop; All is never changed in this class.
	''' </summary>
	Private DdE As DragDropEffects = DragDropEffects.All
	Private DraggedObject As DataObject = Nothing

	''' <summary>
	''' Finishes a drop: the marker is hidden, the base view gets a left mouse-up so any selection
	''' it started ends, and the host receives MyDragDrop when the destination delegate accepts the
	''' cell under the cursor.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()>
	Protected Overrides Sub OnDragDrop(ByVal drgevent As System.Windows.Forms.DragEventArgs)
		Try
			If Not EnabledEditMode Then Exit Sub
			Me.ShiftPanel.Visible = False
			drgevent.Effect = Me.DdE
			Dim selection As IRange = Nothing
			Dim e As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, 0, 0, 0)
			MyBase.OnMouseUp(e)
			If Not Behavior.OnDropableDestination Is Nothing Then
				If OnDropableDestination(drgevent, selection) Then
					ShiftPanel.Visible = False
					drgevent.Effect = Me.DdE
					Dim myCompleted As Boolean
					' The host learns the target cell through selection, which
					' OnDropableDestination fills ByRef from the cursor position.
					RaiseEvent MyDragDrop(Me, drgevent.Data, selection, myCompleted)
					If Not myCompleted Then
						drgevent.Effect = DragDropEffects.None
					End If
					DraggedObject = Nothing
				End If
			End If
			MyBase.OnDragDrop(drgevent)
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, False, "")
		End Try
	End Sub
	''' <summary>
	''' Hit-tests the cursor position and asks the host delegate whether that cell may start a drag;
	''' only called when the delegate is set.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()>
	Private Function OnDragableObject() As Boolean
		Try
			If Not EnabledEditMode Then Return False
			Dim selection As IRange = Nothing
			Dim screenLocation As Point = PointToClient(Cursor.Position)
			selection = LocationToRange(screenLocation)
			Return Behavior.OnDragableObject.Invoke(selection)
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, False, "")
			Return False
		End Try
	End Function
	''' <summary>
	''' Maps the cursor to a cell, asks the destination delegate whether the data may be dropped
	''' there, and on acceptance positions and shows ShiftPanel and sets the effect. Selection is
	''' filled whenever a cell is found, even if the drop is then refused.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()>
	Private Function OnDropableDestination(ByVal drgevent As System.Windows.Forms.DragEventArgs, Optional ByRef Selection As IRange = Nothing) As Boolean
		Try
			If Not EnabledEditMode Then Return False
			Dim iRange As IRange = Nothing
			Dim cellCol As Integer = 0
			Dim cellRow As Integer = 0
			Dim dropX As Double
			Dim dropY As Double
			Dim screenLocation As Point = PointToClient(Cursor.Position)
			iRange = LocationToRange(screenLocation)
			If Not IsNothing(iRange) Then
				Selection = iRange
				Dim position As DropPosition
				If Behavior.OnDropableDestination.Invoke(drgevent.Data, iRange, position) Then
					cellCol = iRange.Column
					cellRow = iRange.Row

					Select Case position
						Case DropPosition.Above, DropPosition.Left
							' Above and Left use the cell's top-left corner, Below and Right the
							' corner of the next row and column, and HorizontalMiddle the vertical
							' midpoint.
							RangeToLocation(cellRow, cellCol, dropX, dropY)
						Case DropPosition.Below, DropPosition.Right
							RangeToLocation(cellRow + 1, cellCol + 1, dropX, dropY)
						Case DropPosition.HorizontalMiddle
							RangeToLocation(cellRow, cellCol, dropX, dropY)
							Dim nextX As Double
							Dim nextY As Double
							RangeToLocation(cellRow + 1, cellCol + 1, nextX, nextY)
							dropY = (dropY + nextY) / 2
					End Select

					' With split panes, the drop point is moved by the split origin minus the
					' scroll origin of the scrolling pane, pane 3 for four panes and pane 1 for
					' two, so the bar lines up with the visible column.
					If ActiveWorksheetWindowInfo.Panes.Count = 4 Then
						Dim splitX As Double
						Dim splitY As Double
						Dim scrollX As Double
						Dim scrollY As Double
						RangeToLocation(ActiveWorksheetWindowInfo.SplitRows, ActiveWorksheetWindowInfo.SplitColumns, splitX, splitY, SpreadsheetGear.Controls.RangeLocationFlags.TopLeft)
						RangeToLocation(ActiveWorksheetWindowInfo.Panes(3).ScrollRow, ActiveWorksheetWindowInfo.Panes(3).ScrollColumn, scrollX, scrollY, SpreadsheetGear.Controls.RangeLocationFlags.TopLeft)
						dropX += (splitX - scrollX)
						dropY += (splitY - scrollY)
					ElseIf ActiveWorksheetWindowInfo.Panes.Count = 2 Then
						Dim splitX As Double
						Dim splitY As Double
						Dim scrollX As Double
						Dim scrollY As Double
						RangeToLocation(ActiveWorksheetWindowInfo.SplitRows, ActiveWorksheetWindowInfo.SplitColumns, splitX, splitY, SpreadsheetGear.Controls.RangeLocationFlags.None)
						RangeToLocation(ActiveWorksheetWindowInfo.Panes(1).ScrollRow, ActiveWorksheetWindowInfo.Panes(1).ScrollColumn, scrollX, scrollY, SpreadsheetGear.Controls.RangeLocationFlags.None)
						dropX += (splitX - scrollX)
						dropY += (splitY - scrollY)
					End If

					Select Case position
						Case DropPosition.Above, DropPosition.Below, DropPosition.HorizontalMiddle
							Dim mergeLeft As Double
							Dim mergeTop As Double
							' For vertical positions the marker covers the target's merge area
							' from its top-left corner. It does not use dropX, dropY or the pane
							' offsets.
							RangeToLocation(Selection.EntireMergeArea.Row, Selection.EntireMergeArea.Column, mergeLeft, mergeTop, SpreadsheetGear.Controls.RangeLocationFlags.None)
							' The marker is scaled from the merge area's width and height by the
							' factors written here.
							ShiftPanel.Size = New Size(CInt(Selection.EntireMergeArea.Width * 1.33), CInt(Selection.EntireMergeArea.Height * 1.3))
							ShiftPanel.Location = New Point(CInt(mergeLeft), CInt(mergeTop))
						Case DropPosition.Left, DropPosition.Right
							' Left and right drops show a 4-pixel bar over the full view height at
							' the computed x position.
							ShiftPanel.Size = New Size(4, Me.Height)
							ShiftPanel.Location = New Point(CInt(dropX), 0)
					End Select

					ShiftPanel.Visible = True
					drgevent.Effect = DdE
					Return True
				Else
					ShiftPanel.Visible = False
					drgevent.Effect = DragDropEffects.None
				End If
			End If
			Return False
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, False, "")
			Return False
		End Try
	End Function
	''' <summary>
	''' Hides the marker and sends the base view a left mouse-up, so no selection drag is left
	''' running when the cursor leaves the view.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()>
	Protected Overrides Sub OnDragLeave(ByVal e As System.EventArgs)
		Try
			If Not EnabledEditMode Then Exit Sub
			ShiftPanel.Visible = False
			MyBase.OnDragLeave(e)
			Dim myEventArgs As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, 0, 0, 0)
			MyBase.OnMouseUp(myEventArgs)
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, False, "")
		End Try
	End Sub
	''' <summary>
	''' Same decision as OnDragOver, made as soon as the drag enters, so the marker and effect are
	''' right before the first move.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()>
	Protected Overrides Sub OnDragEnter(ByVal drgevent As System.Windows.Forms.DragEventArgs)
		Try
			If Not EnabledEditMode Then Exit Sub
			Dim left As Double = 0
			Dim top As Double = 0
			If Not Behavior.OnDropableDestination Is Nothing Then
				OnDropableDestination(drgevent)
			Else
				ShiftPanel.Visible = False
				drgevent.Effect = DragDropEffects.None
			End If
			MyBase.OnDragEnter(drgevent)
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, False, "")
		End Try
	End Sub
	''' <summary>
	''' Handles the left button only. Double clicks can be suppressed; with OwnEdit a single click
	''' first commits the open editor, and a double click is passed on as a single click. A single
	''' click on a draggable cell prepares the drag data and drag box.
	''' </summary>
	Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
		Try
			If e.Button = System.Windows.Forms.MouseButtons.Left Then
				' Without OwnEdit, NoDoubleClick drops the second click completely, so the base
				' view never sees it.
				If Behavior.NoDoubleClick And Not Behavior.OwnEdit Then
					Select Case e.Clicks
						Case 2
							Exit Sub
					End Select
				End If
				If Behavior.OwnEdit Then
					Select Case e.Clicks
						Case 1
							' The commit has to happen before the base view moves the active cell,
							' because MyControlLostFocus reads the PMControl of the active cell; a
							' failed commit keeps the click from reaching the grid.
							If Not MyControlLostFocus(Nothing, Nothing) Then
								Exit Sub
							End If
						Case 2
							DoubleClicked = True
							If Behavior.NoDoubleClick Or Me.ActiveCell.Locked Then
								Exit Sub
							Else
								' The base view gets a single click, so the grid only selects the
								' cell and does not open its own editor; MyDoubleClick follows in
								' OnMouseUp.
								Dim myEventArgs As New System.Windows.Forms.MouseEventArgs(e.Button, 1, e.X, e.Y, e.Delta)
								MyBase.OnMouseDown(myEventArgs)
								Exit Sub
							End If
					End Select
				End If
				If Not Behavior.OnDragableObject Is Nothing Then
					Select Case e.Clicks
						Case 1
							If OnDragableObject() Then
								If Behavior.GetDragObject Is Nothing Then
									' Without a GetDragObject delegate, a plain DataObject built
									' from a fixed string is prepared.
									DraggedObject = New DataObject("Test")
								Else
									DraggedObject = Behavior.GetDragObject.Invoke
								End If
								Dim dragSize As Size = SystemInformation.DragSize
								' With a 4-by-4 drag size and a click at (100, 50), the box covers
								' (98, 48) to (102, 52).
								dragBoxFromMouseDown = New Rectangle(New Point(CInt(e.X - (dragSize.Width / 2)), CInt(e.Y - (dragSize.Height / 2))), dragSize)
							End If
					End Select
				End If
			End If
			MyBase.OnMouseDown(e)
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, False, "")
		End Try
	End Sub
	''' <summary>
	''' The base view handles the release first, so ActiveCell is already the clicked cell. With
	''' editing disabled, the cell opens as a read-only editor; otherwise a single left click on an
	''' unlocked cell opens a normal editor when none is open. With OwnEdit, a pending double click
	''' and MyFinalEdit are raised afterwards.
	''' </summary>
	Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
		Try
			MyBase.OnMouseUp(e)
			DraggedObject = Nothing
			If Not EnabledEditMode Then
				CreateMyControl(Me.ActiveCell.Text, True)
				Exit Sub
			End If
			If e.Clicks = 1 AndAlso e.Button = System.Windows.Forms.MouseButtons.Left AndAlso Not ActiveCell.Locked AndAlso Not _editMode Then
				CreateMyControl(Me.ActiveCell.Text, False)
			End If
			If Behavior.OwnEdit Then
				If DoubleClicked Then
					DoubleClicked = False
					Dim myEvent As New myEventParams
					RaiseEvent MyDoubleClick(Me, myEvent)
				End If
				RaiseEvent MyFinalEdit(Me, Nothing)
			End If
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, False, "")
		End Try
	End Sub

	''' <summary>
	''' Sets the flag passed ByRef; CreateMyControl passes _editMode, so this turns edit mode on.
	''' </summary>
	Private Sub EnterEditMode(ByRef EditOrListMode As Boolean)
		EditOrListMode = True
	End Sub
	Private Sub LeaveEditMode()
		_editMode = False
	End Sub
	''' <summary>
	''' True while CheckedListBox_ItemCheck changes ticks itself, because SetItemChecked raises
	''' ItemCheck again.
	''' </summary>
	Private updating As Boolean
	''' <summary>
	''' Keeps All in step with the other items: ticking All ticks every item, unticking it unticks
	''' every item, and changing any other item unticks All. ItemCheck fires before the new state is
	''' applied, so e.NewValue is the state being set.
	''' </summary>
	Private Sub CheckedListBox_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs)
		If updating Then Exit Sub
		Dim myCheckedListBox As CheckedListBox = DirectCast(sender, CheckedListBox)
		myCheckedListBox.BeginUpdate()
		updating = True
		If e.Index = 0 AndAlso e.NewValue = CheckState.Checked Then
			For step1 As Integer = 1 To myCheckedListBox.Items.Count - 1
				myCheckedListBox.SetItemChecked(step1, True)
			Next
		ElseIf e.Index = 0 AndAlso e.NewValue = CheckState.Unchecked Then
			For step1 As Integer = 1 To myCheckedListBox.Items.Count - 1
				myCheckedListBox.SetItemChecked(step1, False)
			Next
		Else
			myCheckedListBox.SetItemChecked(0, False)
		End If
		myCheckedListBox.EndUpdate()
		updating = False
	End Sub

	Private Sub TextBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
		RaiseEvent TextBoxDoubleClick(Me.ActiveCell)
	End Sub
	''' <summary>
	''' Lets through digits, control keys, and a minus only when the text has none yet or the
	''' selection about to be replaced contains it; everything else is swallowed.
	''' </summary>
	Private Sub IntegerTextBoxKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
		If Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar) Then
		Else
			Dim theTextBox As TextBox = DirectCast(sender, TextBox)
			If e.KeyChar = "-" AndAlso (theTextBox.Text.IndexOf(("-")) < 0 OrElse theTextBox.SelectedText.Contains(e.KeyChar)) Then
			Else
				e.Handled = True
			End If
		End If
	End Sub
	''' <summary>
	''' Like the integer filter, but a period or comma is first turned into the current culture's
	''' decimal separator, so typing a period under a culture that uses a comma inserts a comma. At
	''' most one separator and one minus are accepted.
	''' </summary>
	Private Sub FloatTextBoxKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
		If Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar) Then
		Else
			Dim theTextBox As TextBox = DirectCast(sender, TextBox)
			Dim ds As Char = CChar(System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator)
			If (e.KeyChar = "." OrElse e.KeyChar = ",") AndAlso e.KeyChar <> ds Then
				e.KeyChar = ds
			End If
			If (e.KeyChar = "-" OrElse e.KeyChar = ds) AndAlso (theTextBox.Text.IndexOf(e.KeyChar) < 0 OrElse theTextBox.SelectedText.Contains(e.KeyChar)) Then
			Else
				e.Handled = True
			End If
		End If
	End Sub

	''' <summary>
	''' Closes the editor without committing when another sheet tab becomes active, so no overlay
	''' stays over a cell of the old sheet.
	''' </summary>
	Private Sub MyWorkbookView_ActiveTabChanged(ByVal sender As System.Object, ByVal e As SpreadsheetGear.Windows.Forms.ActiveTabChangedEventArgs) Handles MyBase.ActiveTabChanged
		CancelEditMode()
	End Sub
	''' <summary>
	''' Delete removes the selected entry from the PMControl at once, which is why
	''' MyControlLostFocus commits nothing for multiple lists. The selection then stays at the same
	''' index, or moves back one at the end: with three items, deleting index 2 selects index 1.
	''' </summary>
	Private Sub ListBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		If EnabledEditMode Then
			If e.KeyCode = Keys.Delete Then
				Dim myListBox As ListBox = DirectCast(sender, ListBox)
				Dim PMctl As PMControl = PMDesc.GetPMControl(Me.ActiveCell)
				'TEXT 2013-2-11
				If myListBox.SelectedIndex > -1 AndAlso Not PMctl Is Nothing Then
					'TEXT Ende
					Dim selectedValue As ListBoxItem = DirectCast(myListBox.SelectedItem, ListBoxItem)
					PMctl.RemoveValue(selectedValue.Code)
					myListBox.BeginUpdate()
					With myListBox
						Dim Index As Integer = .SelectedIndex
						.Items.RemoveAt(Index)
						If Index < .Items.Count Then
							.SelectedIndex = Index
						ElseIf .Items.Count > 0 Then
							.SelectedIndex = Index - 1
						End If
					End With
					myListBox.EndUpdate()
				End If
				'TEXT Ende
			End If
		End If
	End Sub
	Private Sub ListBox_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
		RaiseEvent ListBoxDoubleClick(Me.ActiveCell)
	End Sub
	''' <summary>
	''' Enter commits the date and Escape discards it; both are marked handled so the picker does
	''' not process the key. Closing the drop-down also commits.
	''' </summary>
	Private Sub DateTimePicker_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		Try
			Select Case e.KeyCode
				Case Keys.Enter
					MyControlLostFocus(sender, Nothing)
					e.Handled = True
				Case Keys.Escape
					CancelEditMode()
					e.Handled = True
			End Select
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, False, "")
		End Try
	End Sub

	''' <summary>
	''' Writes a value into a protected sheet by lifting content protection for the write and
	''' restoring it only when it was on before.
	''' </summary>
	Public Shared Sub SetRangeValue(ByVal functionName As String, ByVal targetRange As IRange, ByVal newValue As Object)
		Dim unprotected As Boolean
		unprotected = UnProtectContents(targetRange.Worksheet)
		targetRange.Value = newValue
		ProtectContents(targetRange.Worksheet, unprotected)
	End Sub
	''' <summary>
	''' Returns whether protection was on, so the caller can pass it to ProtectContents.
	''' </summary>
	Public Shared Function UnProtectContents(ByVal wsht As IWorksheet) As Boolean
		Dim [protected] As Boolean = wsht.ProtectContents
		If [protected] Then wsht.ProtectContents = False
		Return [protected]
	End Function
	''' <summary>
	''' Only switches protection on; passing False leaves the sheet as it is.
	''' </summary>
	Public Shared Sub ProtectContents(ByVal wsht As IWorksheet, ByVal locked As Boolean)
		If locked Then wsht.ProtectContents = True
	End Sub
	'TreeView Begin
	Private Sub TreeView_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		RaiseEvent TreeViewKeyUp(sender, e)
	End Sub
	''' <summary>
	''' Stores the selected node's Name in the PMControl as the last selected code before notifying
	''' the host.
	''' </summary>
	Private Sub TreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
		Try
			Dim myTreeView As TreeView = DirectCast(sender, TreeView)
			If Not myTreeView.SelectedNode Is Nothing Then
				Dim PMctl As PMControl = PMDesc.GetPMControl(Me.ActiveCell)
				If PMctl IsNot Nothing Then
					PMctl.LastSelectedCode = myTreeView.SelectedNode.Name
				End If
			End If
			RaiseEvent TreeViewAfterSelect(ActiveCell, sender, e)
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, True, "")
		End Try
	End Sub
	''' <summary>
	''' Moves the dragged node under the node below the cursor, selects it, writes the whole tree
	''' back into the PMControl kept in the TreeView's Tag, and then notifies the host.
	''' </summary>
	Private Sub TreeView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
		Try
			Dim myTreeView As TreeView = DirectCast(sender, TreeView)
			Dim pt As New Point(e.X, e.Y)
			pt = myTreeView.PointToClient(pt)
			Dim DragToNode As TreeNode = myTreeView.GetNodeAt(pt)
			If Not DragToNode Is Nothing Then
				Dim DragFromNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
				myTreeView.Nodes.Remove(DragFromNode)
				DragToNode.Nodes.Add(DragFromNode)
				myTreeView.SelectedNode = DragFromNode
				SaveTree(myTreeView, DirectCast(myTreeView.Tag, PMControl))
				RaiseEvent TreeViewDragDrop(sender, e, DirectCast(myTreeView.Tag, PMControl))
			End If
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, True, "")
		End Try
	End Sub
	''' <summary>
	''' Set when a tree node drag starts or enters the tree and cleared on mouse up or when other
	''' data enters.
	''' </summary>
	Private CurrentyDraggingTree As Boolean
	Private Sub TreeView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
		Try
			If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
				e.Effect = DragDropEffects.Move
				CurrentyDraggingTree = True
			Else
				e.Effect = DragDropEffects.None
				CurrentyDraggingTree = False
			End If
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, True, "")
		End Try
	End Sub
	''' <summary>
	''' Refuses a move when there is no target or dragged node, when the target is already its
	''' parent or the node itself, when the target's parent is named -2, or when the target is named
	''' -2 and the dragged node has children. It then walks up from the target so that a node cannot
	''' be dropped into its own subtree.
	''' </summary>
	Private Sub TreeView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
		Try
			Dim myTreeView As TreeView = DirectCast(sender, TreeView)
			Dim dragFromNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
			Dim pt As New Point(e.X, e.Y)
			pt = myTreeView.PointToClient(pt)
			Dim DragToNode As TreeNode = myTreeView.GetNodeAt(pt)
			If DragToNode Is Nothing OrElse dragFromNode Is Nothing OrElse dragFromNode.Parent Is DragToNode OrElse dragFromNode Is DragToNode OrElse (Not (DragToNode.Parent Is Nothing) AndAlso DragToNode.Parent.Name = "-2") OrElse (DragToNode.Name = "-2" AndAlso dragFromNode.Nodes.Count > 0) Then
				e.Effect = DragDropEffects.None
				Exit Sub
			End If
			While Not DragToNode Is Nothing
				If DragToNode Is dragFromNode Then
					e.Effect = DragDropEffects.None
					Exit Sub
				End If
				DragToNode = DragToNode.Parent
			End While
			e.Effect = DragDropEffects.Move
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, True, "")
		End Try
	End Sub
	Private Sub TreeView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		CurrentyDraggingTree = False
	End Sub
	Private Sub TreeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) 'TEXT 2014-2-14
		RaiseEvent TreeViewMouseDown(ActiveCell, sender, e)
	End Sub
	''' <summary>
	''' Starts a move drag of a tree node while editing is enabled. Nodes whose Name converts to a
	''' number below 1 stay fixed, and a non-numeric Name throws and is reported.
	''' </summary>
	Private Sub TreeView_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
		Try
			If Not EnabledEditMode Then
				Exit Sub
			End If
			Dim myTreeView As TreeView = DirectCast(sender, TreeView)
			Dim myWorkingNode As TreeNode = CType(e.Item, TreeNode)
			If myWorkingNode Is Nothing Then
				Exit Sub
			ElseIf CInt(myWorkingNode.Name) < 1 Then
				Exit Sub
			End If 'TEXT 2015-10-06 Take out Root Element
			' When the top node has no next sibling, no drag starts.
			If myTreeView.TopNode.NextNode Is Nothing Then Exit Sub
			Dim dde As DragDropEffects = DragDropEffects.Move
			CurrentyDraggingTree = True
			myTreeView.DoDragDrop(e.Item, dde)
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, True, "")
		End Try
	End Sub
	''' <summary>
	''' Flattens the tree in depth-first order into parallel code and text lists and hands them to
	''' the PMControl: a root named 5 with a child named 7 gives the codes 5;-1 and 7;5.
	''' </summary>
	Public Shared Sub SaveTree(ByVal tw As TreeView, ByVal PMctl As PMControl)
		Dim Codes As New List(Of Object)
		Dim Values As New List(Of Object)

		For Each tn As TreeNode In tw.Nodes
			AddTreeCode(tn, Codes, Values)
		Next
		PMctl.AddValues(Codes, Values)
	End Sub
	Private Shared Sub AddTreeCode(ByVal tn As TreeNode, ByVal codes As Generic.List(Of Object), ByVal values As Generic.List(Of Object))
		' Nodes the utility marks as internal are left out, but their children are still visited
		' and keep the internal node's Name as their parent code.
		If Not TreeViewUtility.IsInternalTreeItem(CInt(tn.Name)) Then
			codes.Add(tn.Name & ";" & If(tn.Parent Is Nothing, "-1", tn.Parent.Name))
			values.Add(tn.Text)
		End If
		For Each Child As TreeNode In tn.Nodes
			AddTreeCode(Child, codes, values)
		Next
	End Sub
	'TreeView End

	Public ReadOnly Property IsPMControlActive() As Boolean
		Get
			' True from the moment CreateMyControl builds an editor until CancelEditMode removes
			' it, including the short span after LeaveEditMode inside a commit.
			Return Not Me.myEditControl Is Nothing
		End Get
	End Property
	''' <summary>
	''' The open overlay editor, or Nothing when none is open; callers must not keep it, because
	''' CancelEditMode disposes it.
	''' </summary>
	Public ReadOnly Property ActivePMControl() As Control
		Get
			Return Me.myEditControl
		End Get
	End Property

End Class
