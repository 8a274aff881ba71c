' Keyboard and cell-edit hooks for a SpreadsheetGear workbook view decide, from the Behavior
' flags, whether F2, Enter, Space, Delete and typed characters open a custom editor (text box,
' list box or structured-list form), raise an event for outside handling, or fall through to the
' native in-cell editor. Two fields tie the handlers together. keyBackspaceWasPressed is set on a
' Backspace key-down and read by OnCellEndEdit to restore column defaults. SwitchedToNative
' records that OwnEdit was turned off for one native edit, and end or cancel turns it back on.
' Begin, end and cancel edit also toggle the main form's copy/paste shortcuts and the context
' menu.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports System.Windows.Forms
Imports System.Drawing
Imports LorsaTro.Common

Partial Public Class MyWorkbookView
    Inherits SpreadsheetGear.Windows.Forms.WorkbookView

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Cleared on every key-down and key-up, so the flag is true only between a Backspace
        ' key-down and the next key-up, unless an edit ends or is cancelled first.
        keyBackspaceWasPressed = False
        Dim selectedSheetname = ActiveCell.Worksheet.Name
        ' With NoDoubleClick, F2 is swallowed before base handling, so neither the custom nor the
        ' native editor opens.
        If Behavior.NoDoubleClick Then
            Select Case e.KeyCode
                Case Keys.F2
                    Exit Sub
            End Select
        End If
        If Behavior.OwnEdit Then
            Select Case e.KeyCode
                Case Keys.Back
                    keyBackspaceWasPressed = True
                ' Return never reaches the base class here; Enter is handled in OnKeyPress through
                ' HandleMovingcursor.
                Case Keys.Return
                    Exit Sub
                Case Keys.F2
                    ' F2 is refused on locked cells unless locked-cell editing is allowed, and
                    ' always when editing is disabled.
                    If (ActiveCell.Locked And Not Behavior.AllowEditingInLockedCells) Or Not Behavior.AllowEditing Then
                        Exit Sub
                    End If
                    ' Formula cells whose values are not shown in the edit control use the native
                    ' editor. OwnEdit is switched off, and Exit Select leaves the key Select, so
                    ' F2 falls through to MyBase.OnKeyDown. The two outside-edit columns are
                    ' exempt and continue to the text-building path.
                    If Not Behavior.ShowValueInEditControl AndAlso ActiveCell.Formula.StartsWith("=") Then
                        If QuantityFormulaColumnForEditOutsideUsingF2 > -1 AndAlso ActiveCell.Column = QuantityFormulaColumnForEditOutsideUsingF2 Then
                        ElseIf VariablesForSetColumnForEditOutsideUsingF2 > -1 AndAlso ActiveCell.Column = VariablesForSetColumnForEditOutsideUsingF2 Then
                        Else
                            Behavior.OwnEdit = False
                            SwitchedToNative = True
                            Exit Select
                        End If
                    End If
                    ' For Date, Time and DateTime formats, the cell value is read as an OLE
                    ' Automation serial, so 1.5 becomes noon on 31 Dec 1899 in the current
                    ' culture's format. A value that does not convert gives an empty string.
                    Dim str As String = ""
                    Select Case ActiveCell.NumberFormatType
                        Case NumberFormatType.Date, NumberFormatType.Time, NumberFormatType.DateTime
                            Try
                                str = Date.FromOADate(CDbl(ActiveCell.Value)).ToString
                            Catch ex As Exception
                                str = ""
                            End Try
                        Case Else
                            If IsNothing(ActiveCell.Value) Then
                                str = ""
                            ElseIf ActiveCell.NumberFormat.EndsWith("%") AndAlso Not ActiveCell.NumberFormat.EndsWith("\%") AndAlso IsNumeric(ActiveCell.Value) Then
                                str = (ActiveCell.Value * 100).ToString()
                            Else
                                str = ReplaceChar10by13Plus10(ActiveCell.Value.ToString())
                            End If
                    End Select
                    ' A column index above -1 enables outside editing for that column. The text
                    ' gets a marker prefix and goes to MyBeginEditWithTextBox subscribers, and
                    ' e.Handled ends the key processing.
                    If QuantityFormulaColumnForEditOutsideUsingF2 > -1 AndAlso ActiveCell.Column = QuantityFormulaColumnForEditOutsideUsingF2 Then
                        Dim params = New myEventParams
                        params.entry = "{FORMULA_FOR_QUANTITY}" & str
                        RaiseEvent MyBeginEditWithTextBox(Me, params)
                        e.Handled = True
                        Exit Sub
                    End If
                    If VariablesForSetColumnForEditOutsideUsingF2 > -1 AndAlso ActiveCell.Column = VariablesForSetColumnForEditOutsideUsingF2 Then
                        Dim params = New myEventParams
                        params.entry = "{VARIABLES_FOR_SETS}" & str
                        RaiseEvent MyBeginEditWithTextBox(Me, params)
                        e.Handled = True
                        Exit Sub
                    End If
                    TakeTextFromFormula(str)

                    CreateMyTextbox(str)
                    ' EditmodeInternal is True only when the text box opens with existing content.
                    If str.Length = 0 Then
                        EditmodeInternal = False
                    Else
                        EditmodeInternal = True
                    End If
                    Exit Sub
            End Select
        End If

        ' Navigation keys go to MyArrowHandling subscribers first; setting handled in the params
        ' suppresses the default selection move.
        If Behavior.OwnArrowHandling Then
            Select Case e.KeyCode
                Case Keys.Left, Keys.Up, Keys.Right, Keys.Down, Keys.PageDown, Keys.PageUp, Keys.Home, Keys.End

                    Dim params = New myEventParams
                    params.keyeventargs = e
                    RaiseEvent MyArrowHandling(Me, params)
                    If params.handled Then
                        Exit Sub
                    End If
            End Select
        End If

        ' Up is blocked on the MinRowForScrollUp row, so the selection cannot move above it; a
        ' value of 0 turns this off.
        If Behavior.MinRowForScrollUp > 0 AndAlso ActiveCell.Row = Behavior.MinRowForScrollUp AndAlso e.KeyCode = Keys.Up Then
            Exit Sub
        End If
        MyBase.OnKeyDown(e)

    End Sub

    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        keyBackspaceWasPressed = False
        If Behavior.NoDoubleClick Then
            Select Case e.KeyCode
                Case Keys.F2
                    Exit Sub
            End Select
        End If
        ' Delete raises MyDelete with the current selection. If no subscriber sets handled, the
        ' key reaches the base class. Return and F2 key-ups are swallowed to match their
        ' key-downs.
        If Behavior.OwnEdit And Behavior.AllowEditing Then
            Select Case e.KeyCode
                Case Keys.Delete
                    Dim params = New myEventParams
                    params.range = RangeSelection
                    RaiseEvent MyDelete(Me, params)
                    If params.handled Then
                        Exit Sub
                    End If
                Case Keys.Return, Keys.F2
                    Exit Sub
            End Select
        End If
        MyBase.OnKeyUp(e)
    End Sub

    Protected Overrides Sub OnCellBeginEdit(e As SpreadsheetGear.Windows.Forms.CellBeginEditEventArgs)
        ' The base call runs first, so e.Cancel reflects any handler that vetoed the edit. The
        ' shortcut and menu changes below last only until OnCellEndEdit or OnCellCancelEdit
        ' reverses them.
        MyBase.OnCellBeginEdit(e)
        If Not e.Cancel Then
            If Mainform IsNot Nothing Then
                Mainform.RemoveCopyPasteShortcuts(True)
            End If

            If ContextMenuStrip IsNot Nothing Then
                ContextMenuStrip.Enabled = False
            End If
        End If
    End Sub

    Protected Overrides Sub OnCellCancelEdit(e As SpreadsheetGear.Windows.Forms.CellCancelEditEventArgs)
        keyBackspaceWasPressed = False
        MyBase.OnCellCancelEdit(e)
        ' Cancelling restores the same state as a completed edit, including turning OwnEdit back
        ' on after a switch to the native editor.
        If Not e.Cancel Then
            If Mainform IsNot Nothing Then
                Mainform.AddCopyPasteShortcuts()
            End If

            If ContextMenuStrip IsNot Nothing Then
                ContextMenuStrip.Enabled = True
            End If

            If SwitchedToNative Then
                Behavior.OwnEdit = True
                SwitchedToNative = False
            End If
        End If
    End Sub

    Protected Overrides Sub OnCellEndEdit(e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs)
        ' With ";" as list separator, an entry such as "=SUM(A1;" is not committed. A space is
        ' appended and the end of edit is cancelled, keeping the editor open.
        If QDAPI.Common.ListSeparator = ";" AndAlso e.Entry.StartsWith("=") AndAlso e.Entry.EndsWith(QDAPI.Common.ListSeparator) Then
            e.Entry &= " "
            e.Cancel = True
            keyBackspaceWasPressed = False
            Exit Sub
        End If

        Dim link As Boolean = False
        Dim linkText As String = ""
        Dim linkRange As IRange = Nothing
        Dim linkEntry As String = ""
        ' Non-formula entries starting with http:, https:, ftp:, ftps:, mailto: or file: (in any
        ' case) are remembered, so a hyperlink can be attached after the base commit. Formulas are
        ' never turned into links.
        If Not e.Entry.StartsWith("=") Then
            If e.Entry.ToLower.StartsWith("http:") Then
                link = True
            ElseIf e.Entry.ToLower.StartsWith("ftp:") Then
                link = True
            ElseIf e.Entry.ToLower.StartsWith("https:") Then
                link = True
            ElseIf e.Entry.ToLower.StartsWith("ftps:") Then
                link = True
            ElseIf e.Entry.ToLower.StartsWith("mailto:") Then
                link = True
            ElseIf e.Entry.ToLower.StartsWith("file:") Then
                link = True
            End If
            If link Then
                linkText = e.Entry.Trim
                linkEntry = e.Entry
                linkRange = e.ActiveCell
            End If
        End If

        ' For Date and DateTime formats, the entry is parsed with CDate in the current culture and
        ' replaced by its OADate serial text. An unparsable entry stays as typed because the
        ' exception is swallowed. Time-only formats are not converted here.
        If Behavior.ConvertDateEntriesToOADate Then
            Try
                If e.ActiveCell.NumberFormatType = NumberFormatType.Date OrElse e.ActiveCell.NumberFormatType = NumberFormatType.DateTime Then
                    Dim adate = CDate(e.Entry)
                    Dim odate = adate.ToOADate
                    e.Entry = odate.ToString

                End If
            Catch ex As Exception
            End Try
        End If

        ' After a Backspace in own-edit mode, an entry that trims to empty is replaced by the
        ' column's default from _DefaultValuesForColumns. This applies when values are shown or
        ' the cell holds no formula. Column 0 never gets a default.
        If Behavior.OwnEdit AndAlso keyBackspaceWasPressed Then
            If Behavior.ShowValueInEditControl OrElse Not ActiveCell.Formula.StartsWith("=") Then
                If e.Entry.Trim = "" Then
                    Dim column As Integer = ActiveCell.Column
                    If column > 0 AndAlso Not IsNothing(_DefaultValuesForColumns) AndAlso _DefaultValuesForColumns.ContainsKey(column) Then
                        e.Entry = _DefaultValuesForColumns(column)
                    End If
                End If
            End If
            keyBackspaceWasPressed = False
        End If

        ' Cleared on every path, so a Backspace in one edit cannot affect the next.
        keyBackspaceWasPressed = False

        MyBase.OnCellEndEdit(e)

        If Not e.Cancel Then
            If Mainform IsNot Nothing Then
                Mainform.AddCopyPasteShortcuts()
            End If

            If ContextMenuStrip IsNot Nothing Then
                ContextMenuStrip.Enabled = True
            End If

            If SwitchedToNative Then
                Behavior.OwnEdit = True
                SwitchedToNative = False
            End If

            ' The link is applied only after the base commit and only if the edit was not
            ' cancelled. Any existing hyperlink is removed. The trimmed text is used as the
            ' address and screen tip, and the untrimmed entry as the display text. The font is
            ' forced to plain blue single underline. Any failure leaves the cell as committed.
            If link Then
                If Not linkText = "" Then
                    If Not IsNothing(linkRange) Then
                        Try
                            CommonUtility.DeleteHyperlinks(linkRange.Cells(0, 0))
                            linkRange.Worksheet.Hyperlinks.Add(linkRange.Cells(0, 0), linkText, "", linkText, linkEntry)
                            linkRange.Cells(0, 0).Font.Color = Colors.Blue
                            linkRange.Cells(0, 0).Font.Underline = UnderlineStyle.Single
                            linkRange.Cells(0, 0).Font.Bold = False
                            linkRange.Cells(0, 0).Font.Italic = False
                            linkRange.Cells(0, 0).Font.Strikethrough = False
                            linkRange.Cells(0, 0).Font.Subscript = False
                            linkRange.Cells(0, 0).Font.Superscript = False

                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' For a dependent structured-list column, the same-row parent cell text is mapped to a
    ''' mnemonic. That mnemonic selects the comma-separated child list, so "A,B,C" gives three
    ''' items, with no trimming. A mnemonic of five spaces counts as empty. The result is Nothing
    ''' for the edit-selection workbook, columns without a parent, or parents with no entry.
    ''' </summary>
    Private Function GetAllowedMnemonics() As List(Of String)
        If IsEditSelectionWorkbook Then Return Nothing

        Dim allowedMnemonics As List(Of String) = Nothing
        If Not StructuredList Is Nothing AndAlso StructuredList(ActiveCell.Column).ParentColumn > 0 Then
            Dim parentValue = ActiveWorksheet.Cells(ActiveCell.Row, StructuredList(ActiveCell.Column).ParentColumn).Text
            Dim parentMnemonic As String = Me.estimate.GetMnemonic(parentValue, StructuredList(ActiveCell.Column).ParentColumnID)
            If parentMnemonic = "     " Then
                parentMnemonic = ""
            End If
            If StructuredList(ActiveCell.Column).AllowedChildValues.ContainsKey(parentMnemonic) Then
                allowedMnemonics = StructuredList(ActiveCell.Column).AllowedChildValues.Item(parentMnemonic).Split(",").ToList
            End If
        End If
        Return allowedMnemonics
    End Function

    ''' <summary>
    ''' Dependent columns keep only validation values whose child mnemonic appears in the parent's
    ''' allowed list. Other columns get all valid values minus the "[FreeInput]" marker. The result
    ''' is Nothing when the column has no validation list, nothing is allowed, ParentColumnID is
    ''' empty, or nothing matches.
    ''' </summary>
    Private Function GetAllowedEntries() As List(Of String)
        Dim allowedEntries As List(Of String) = Nothing
        If Not ValidationList Is Nothing AndAlso ValidationList.ContainsKey(ActiveCell.Column) Then
            If Not IsEditSelectionWorkbook AndAlso Not StructuredList Is Nothing AndAlso StructuredList.ContainsKey(ActiveCell.Column) AndAlso StructuredList(ActiveCell.Column).ParentColumn > 0 Then
                Dim allowedMnemonics = GetAllowedMnemonics()
                If Not allowedMnemonics Is Nothing Then
                    If Not Me.StructuredList(ActiveCell.Column).ParentColumnID = "" Then
                        For Each e In ValidationList(ActiveCell.Column).ValidValues
                            Dim mnemonic As String = estimate.GetMnemonic(e, StructuredList(ActiveCell.Column).ChildColumnID)
                            If allowedMnemonics.Contains(mnemonic) Then
                                If allowedEntries Is Nothing Then
                                    allowedEntries = New List(Of String)
                                End If
                                allowedEntries.Add(e)
                            End If
                        Next
                    End If
                End If
            Else
                allowedEntries = ValidationList(ActiveCell.Column).ValidValues.ToList

                If allowedEntries.Contains("[FreeInput]") Then
                    allowedEntries.Remove("[FreeInput]")
                End If
            End If

        End If
        Return allowedEntries
    End Function

    Protected Overrides Sub OnKeyPress(e As System.Windows.Forms.KeyPressEventArgs)
        Dim ascii As Integer = AscW(e.KeyChar)
        ' Space or Enter on an unlocked, editable cell opens a picker instead of the text editor.
        ' Structured-list columns take priority over validation lists. The structured list form is
        ' shown non-modally, owned by the parent control.
        If Behavior.OwnEdit And Behavior.AllowEditing And (e.KeyChar = " " Or e.KeyChar = vbCr) And Not ActiveCell.Locked Then
            Dim str = ActiveCell.Text
            If Not StructuredList Is Nothing AndAlso StructuredList.ContainsKey(ActiveCell.Column) Then
                Dim allowedMnemonics = GetAllowedMnemonics()
                StructuredListForm = New StructuredListBox(StructuredList(ActiveCell.Column).OverheadSheet, StructuredList(ActiveCell.Column).ShowWhat, ActiveWorksheetWindowInfo.Zoom, GetMnemonicFromCell(ActiveCell), Me, allowedMnemonics)
                StructuredListForm.Show(Me.Parent)
                Exit Sub
            ElseIf Not ValidationList Is Nothing AndAlso ValidationList.ContainsKey(ActiveCell.Column) Then
                CreateMyListbox(str)
                Exit Sub
            End If
        End If
        Select Case e.KeyChar
            Case Chr(Keys.Enter)
                HandleMovingcursor()
                Exit Sub
            ' Character 25 (Ctrl+Y) is swallowed without reaching the base class.
            Case ChrW(25)
                Exit Sub
            Case Else
                ' Typing "=" or "+" outside edit mode switches to the native editor for formula
                ' entry. The key then falls through to MyBase.OnKeyPress because OwnEdit is now
                ' off, and end or cancel edit restores it.
                If Behavior.OwnEdit And Behavior.AllowEditing And (e.KeyChar = "=" Or e.KeyChar = "+") And Not EditMode And Behavior.AllowFormulasInNativeMode And (Not ActiveCell.Locked Or Behavior.AllowEditingInLockedCells) Then
                    Behavior.OwnEdit = False
                    SwitchedToNative = True
                End If
                ' Printable characters (code 32 and above) open the text box seeded with that
                ' character, with EditmodeInternal False. On locked or non-editable cells,
                ' MyKeyPress is raised instead. Control characters go to the base class.
                If Behavior.OwnEdit And ascii >= 32 Then
                    If (ActiveCell.Locked And Not Behavior.AllowEditingInLockedCells) Or Not Behavior.AllowEditing Then
                        RaiseEvent MyKeyPress(Me, e)
                    Else
                        CreateMyTextbox(e.KeyChar)
                        EditmodeInternal = False
                    End If
                    Exit Sub
                Else
                    MyBase.OnKeyPress(e)
                End If
        End Select
        Exit Sub

    End Sub


End Class
