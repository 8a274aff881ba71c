' Manages the controls that edit the active cell in place, and the workbook view's drag-and-drop
' hooks. The repaint methods lay a text box, a validation list box or an auto-list with its label
' panel over the active cell. Key handlers on those controls either keep editing, step through the
' auto-list and its database selector, or commit through EditLostFocus or ListLostFocus, which
' raise MyEndEdit and let a handler cancel. After an accepted commit the cursor moves on, or the
' key is passed to the base grid. The flags RepaintBusy, EditmodeInternal and AutoSelectBusy and
' the FastAccessPosition value are shared by these handlers.
Imports System.Runtime.InteropServices
Imports System.Data.Common
Imports System.Drawing.Printing
Imports QDAPI
Imports System.Drawing
Imports System.ComponentModel
Imports SpreadsheetGear.Drawing.Printing
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear.Drawing
Imports System.Windows.Forms


Partial Public Class MyWorkbookView
    Inherits WorkbookView

    ''' <summary>
    ''' Lays the open editor over the active cell. RepaintBusy makes a nested call return at once,
    ''' and the Finally block clears the flag even when positioning throws.
    ''' </summary>
    Public Sub RepaintTextBox()
        If (EditMode Or ListMode) And RepaintBusy = False Then
            Try
                RepaintBusy = True

                Dim RangeStartX As Integer
                Dim RangeEndX As Integer
                Dim RangeStartY As Integer
                Dim RangeEndY As Integer
                ' The four coordinates come back ByRef as the active cell's pixel bounds inside
                ' the view.
                GetCoordinatesOfActivecell(RangeStartX, RangeEndX, RangeStartY, RangeEndY, Nothing)
                If EditMode Then
                    Dim l As String() = myText.Lines
                    Dim linescount As Integer = l.Count
                    myText.Location = New Point(RangeStartX, RangeStartY)
                    ' The text box is as wide as the cell and gets 5 extra pixels of height for
                    ' each line of text, so a box of 3 lines is 15 pixels taller than the cell.
                    myText.Size = New Size(RangeEndX - RangeStartX, RangeEndY - RangeStartY + linescount * 5)
                    myText.Update()
                ElseIf ListMode Then
                    ' The drop-down is twice the cell width unless Behavior asks for a single
                    ' column width.
                    Dim multiplyX As Integer = If(Behavior.SingleColumnWidthForDropDown = True, 1, 2)
                    With myList.ListBox
                        ' Shows at most 8 rows, one more than the item count for short lists,
                        ' scaled by 96/72. For example, 3 items of height 13 give 4*13*96/72 =
                        ' 69.33, which becomes 69 pixels.
                        .Size = New Size((RangeEndX - RangeStartX) * multiplyX, Math.Min(8, .Items.Count + 1) * .ItemHeight * 96 / 72)
                        ' If the list would run past the right edge, it is shifted left to end at
                        ' the edge, but never past x = 0. The same applies to the bottom edge
                        ' below.
                        If RangeStartX + .Size.Width > Size.Width Then
                            RangeStartX = Math.Max(0, Size.Width - .Size.Width)
                        End If
                        If RangeStartY + .Size.Height > Size.Height Then
                            RangeStartY = Math.Max(0, Size.Height - .Size.Height)
                        End If

                        .Location = New Point(RangeStartX, RangeStartY)
                        .Update()
                    End With
                End If
            Catch ex As Exception
                Throw ex
            Finally
                RepaintBusy = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Places the auto-list and the label panel that names the current database choice. It uses the
    ''' same RepaintBusy guard as RepaintTextBox.
    ''' </summary>
    Public Sub RepaintAutoList()
        If Not myAutoList Is Nothing And RepaintBusy = False Then
            Try
                RepaintBusy = True

                Dim RangeStartX As Integer
                Dim RangeEndX As Integer
                Dim RangeStartY As Integer
                Dim RangeEndY As Integer
                GetCoordinatesOfActivecell(RangeStartX, RangeEndX, RangeStartY, RangeEndY, Nothing)
                ' RangeEndXAL holds a Y coordinate, the top of the auto-list, which starts just
                ' below the text box.
                Dim RangeEndXAL As Integer = myText.Bottom
                ' The label panel sits 25 pixels above the cell, so it does not cover the text
                ' being typed.
                RangeStartY = RangeStartY - 25  ' raise the AutoList
                ' The list is at least 400 pixels wide, and tall enough for up to 10 items plus
                ' one spare row. For example, 25 items of height 15 give 11*15 = 165 pixels.
                myAutoList.Size = New Size(Math.Max(RangeEndX - RangeStartX, 400), (Math.Min(10, myAutoList.Items.Count) + 1) * myAutoList.ItemHeight)
                If RangeStartX + myAutoList.Size.Width > Size.Width Then
                    RangeStartX = Math.Max(0, Size.Width - myAutoList.Size.Width)
                End If


                ' If the list would overflow the bottom of the view, and there is room above the
                ' text box, it opens upward, and the label panel moves to 5 pixels below the cell
                ' instead.
                If RangeEndXAL + myAutoList.Size.Height > Size.Height Then
                    If myText.Top >= myAutoList.Size.Height Then
                        RangeEndXAL = myText.Top - myAutoList.Size.Height ' AutoList goes up
                        RangeStartY = RangeEndY + 5
                    End If
                End If
                ' FastAccessPosition is an index into FastOpenDbases, or one of the codes 999,
                ' 1000 or 1001, which select the three resource labels below. Each code gets its
                ' own background color.
                If FastOpenDbases.Count > 0 And FastAccessPosition < 999 Then
                    myLabel.BackColor = System.Drawing.Color.AliceBlue
                    myLabel.Text = "[" & FastAccessPosition & "] " & FastOpenDbases(FastAccessPosition)
                ElseIf FastAccessPosition = 999 Then
                    myLabel.BackColor = System.Drawing.Color.LightCyan
                    myLabel.Text = My.Resources.AllfavoritesDatabases
                ElseIf FastAccessPosition = 1000 Then
                    myLabel.BackColor = System.Drawing.Color.LemonChiffon
                    myLabel.Text = My.Resources.DatabaseOfTheEstimate
                ElseIf FastAccessPosition = 1001 Then
                    myLabel.BackColor = System.Drawing.Color.Beige
                    myLabel.Text = My.Resources.InternalArticleName
                End If
                myPanel.Location = New Point(RangeStartX, RangeStartY)
                ' The panel gets a 3-pixel margin around the label on each side.
                myPanel.Size = New Size(myLabel.Size.Width + 6, myLabel.Size.Height + 6)
                myLabel.Location = New Point(3, 3)
                myAutoList.Location = New Point(RangeStartX, RangeEndXAL)

                myAutoList.Update()
            Catch ex As Exception
                Throw ex
            Finally
                RepaintBusy = False
            End Try

        End If
    End Sub
    ''' <summary>
    ''' Runs after the key has reached the text box, and fixes up the caret and the text.
    ''' </summary>
    Private Sub EditKeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Left
                If Not myAutoList Is Nothing AndAlso myAutoList.Visible Then
                    ' With the auto-list open, Left would move the caret off the end, so it is
                    ' pushed back to the end. A TextBox clamps a SelectionStart that is too large
                    ' to the text length.
                    myText.SelectionStart = myText.Text.Length + 1                      'Display Last Character
                End If

            Case Keys.Delete
                ' Delete removes the whole selection, then restores the caret to where the
                ' selection started.
                Dim curPos As Integer = myText.SelectionStart                                                       'Remember Cursorposition
                myText.Text = myText.Text.Remove(myText.SelectionStart, myText.SelectionLength)
                myText.Select(curPos, 0)

            Case Keys.Enter
                If e.Alt Then
                    e.Handled = True
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Moves the cursor only when a single cell is selected. Behavior decides the direction, and
    ''' Down wins if both are set.
    ''' </summary>
    Private Sub HandleMovingcursor()
        If Me.RangeSelection.CellCount = 1 Then
            If Behavior.MoveCursorDown Then
                MoveCursorDown()
            ElseIf Behavior.MoveCursorRight Then
                MoveCursorRight()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Scans the rows below the active cell, up to the last row of the used range, and activates
    ''' the first cell in the same column that is unlocked and not in a hidden row. For example,
    ''' from row 5 with used rows 1–20 it tries rows 6 to 20. If no cell qualifies, the cursor stays
    ''' put.
    ''' </summary>
    Private Sub MoveCursorDown()
        Dim RightColumn As Integer = ActiveCell.Column
        Dim HelpRow As Integer = ActiveCell.Row + 1
        For row As Integer = HelpRow To ActiveWorksheet.UsedRange.Row + ActiveWorksheet.UsedRange.RowCount - 1
            If Not ActiveWorksheet.Cells(row, RightColumn).Locked AndAlso Not ActiveWorksheet.Cells(row, RightColumn).EntireRow.Hidden Then
                ActiveWorksheet.Cells(row, RightColumn).Activate()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Works like MoveCursorDown, but along the row: it activates the next unlocked cell to the
    ''' right whose column is not hidden, within the used range.
    ''' </summary>
    Private Sub MoveCursorRight()
        Dim activeRow As Integer = ActiveCell.Row
        Dim HelpColumn As Integer = ActiveCell.Column + 1
        For column As Integer = HelpColumn To ActiveWorksheet.UsedRange.Column + ActiveWorksheet.UsedRange.ColumnCount - 1
            If Not ActiveWorksheet.Cells(activeRow, column).Locked AndAlso Not ActiveWorksheet.Cells(activeRow, column).EntireColumn.Hidden Then
                ActiveWorksheet.Cells(activeRow, column).Activate()
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Handles F2 and Alt+Enter for the text box. A column setting above -1 turns on outside
    ''' editing for the quantity-formula column or the variables column.
    ''' </summary>
    Private Sub EnterF2EditMode(textbox As TextBox, fromF2InTextBox As Boolean)
        Me.keyBackspaceWasPressed = False
        If (QuantityFormulaColumnForEditOutsideUsingF2 > -1 AndAlso ActiveCell.Column = QuantityFormulaColumnForEditOutsideUsingF2) OrElse
          (VariablesForSetColumnForEditOutsideUsingF2 > -1 AndAlso ActiveCell.Column = VariablesForSetColumnForEditOutsideUsingF2) Then
            ' In those two columns, only F2 pressed inside the box does anything. The box is
            ' closed, and its text, caret position and selection length are handed to the
            ' MyBeginEditWithTextBox handler.
            If fromF2InTextBox Then
                TheEntry = Me.myText.Text
                Dim textposition As Integer = Me.myText.SelectionStart
                Dim length As Integer = Me.myText.SelectionLength
                LeaveEditMode(EditMode)
                EditLostFocus(Nothing, Nothing) ' remove myText from Connection and Dispose it
                textbox.Dispose()
                EditmodeInternal = False
                Dim EventP As New myEventParams
                If (QuantityFormulaColumnForEditOutsideUsingF2 > -1 AndAlso ActiveCell.Column = QuantityFormulaColumnForEditOutsideUsingF2) Then
                    ' The entry is a marker prefix, then the text, the caret and the length,
                    ' joined by "{/^\}". For text "2*3" with the caret at 1 and no selection, the
                    ' entry is "{FORMULA_FOR_QUANTITY}{F2WITHINF2}2*3{/^\}1{/^\}0".
                    EventP.entry = "{FORMULA_FOR_QUANTITY}{F2WITHINF2}" & TheEntry & "{/^\}" & textposition.ToString & "{/^\}" & length.ToString

                Else
                    EventP.entry = "{VARIABLES_FOR_SETS}{F2WITHINF2}" & TheEntry & "{/^\}" & textposition.ToString & "{/^\}" & length.ToString

                End If

                RaiseEvent MyBeginEditWithTextBox(Me, EventP)
            End If
            Exit Sub
        End If

        ' For a text or empty cell that wraps, the box grows by one line's worth of height. This
        ' path is reached from Alt+Enter, not from F2 inside the box.
        If (ActiveCell.ValueType = SpreadsheetGear.ValueType.Text Or ActiveCell.ValueType = SpreadsheetGear.ValueType.Empty) AndAlso ActiveCell.WrapText AndAlso
            fromF2InTextBox = False Then
            Dim l As String() = myText.Lines
            Dim linescount As Integer = l.Count
            If linescount > 1 Then
                ' Scales the height by the line count. A box 60 pixels high that now has 3 lines
                ' becomes 60/2*3 = 90.
                myText.Height = CInt(myText.Height / (linescount - 1) * linescount)
            End If
            Me.myText.Select(Me.myText.Text.Length, 0)      ' the curser into the last position
            If Me.myText.Text.Length = 0 Then
                EditmodeInternal = False
            Else
                ' A non-empty box sets EditmodeInternal, so arrow keys then move the caret inside
                ' the box instead of committing.
                EditmodeInternal = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Decides, key by key, whether the text box keeps editing or commits. A commit that is
    ''' accepted is followed by cursor movement or by passing the key on to the base grid.
    ''' </summary>
    Private Sub EditKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        Dim editBox As TextBox = CType(sender, TextBox)
        Dim returnLostFocusValue As Boolean = False

        'Check for Tab or Enter and Release Editmode
        Select Case e.KeyCode
            Case Keys.Enter
                If e.Alt Then
                    e.Handled = True
                    myText.Text += ControlChars.NewLine
                    EnterF2EditMode(editBox, False)
                Else
                    ' A plain Enter passes True, which counts the entry as changed whenever an
                    ' auto-list exists, even if the text is the same as before.
                    returnLostFocusValue = EditLostFocus(sender, Nothing, True)
                End If
            Case Keys.Tab
                returnLostFocusValue = EditLostFocus(sender, Nothing)

            Case Keys.Left, Keys.Right, Keys.Up, Keys.Down, Keys.Prior, Keys.Next, Keys.Home, Keys.End
                If myAutoList IsNot Nothing AndAlso myAutoList.Visible Then
                    ' Up and Down step through the auto-list and wrap around. With 5 items, Down
                    ' at index 4 goes to 0, and Up at index 0 goes to 4. The key at that index in
                    ' AutoFillDict replaces the text, and the caret goes to its end.
                    If e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Up Then
                        AutoSelectBusy = True
                        Dim selectedText As String = myText.Text
                        If myAutoList.Items.Count > 0 Then
                            If e.KeyCode = Keys.Down Then
                                If myAutoList.SelectedIndex < myAutoList.Items.Count - 1 Then
                                    myAutoList.SelectedIndex += 1
                                Else
                                    myAutoList.SelectedIndex = 0
                                End If
                            Else 'Keys.Up
                                If myAutoList.SelectedIndex > 0 Then
                                    myAutoList.SelectedIndex -= 1
                                Else
                                    myAutoList.SelectedIndex = myAutoList.Items.Count - 1
                                End If
                            End If
                            selectedText = AutoFillDict.Keys(myAutoList.SelectedIndex)
                            myText.Text = selectedText
                            myText.Select(selectedText.Length, 0)
                        Else
                            ' An open auto-list with no items cannot be stepped through, so the
                            ' key commits the entry instead.
                            returnLostFocusValue = EditLostFocus(sender, Nothing)
                        End If
                        If Not myPanel Is Nothing Then
                            If Not FastOpenDbases Is Nothing Then
                                ' In the all-favorites mode (999), the label shows the database
                                ' named by the bracketed tag in the chosen text.
                                If FastAccessPosition = 999 Then
                                    myLabel.Text = SelectMyBase(selectedText)
                                    myPanel.Size = New Size(myLabel.Size.Width + 6, myLabel.Size.Height + 6)
                                End If
                            End If
                        End If
                        AutoSelectBusy = False

                    ElseIf e.KeyCode = Keys.Left OrElse e.KeyCode = Keys.Right Then
                        AutoSelectBusy = True
                        Dim selectedText As String = myText.Text
                        ' Right steps through the databases and wraps. With 3 databases it goes
                        ' 0,1,2,999,0. When the estimate has its own database, it goes
                        ' 0,1,2,999,1000,0.
                        If e.KeyCode = Keys.Right Then
                            If estimate.DatabaseOfEstimate Then
                                If FastAccessPosition = 1000 Then FastAccessPosition = -1
                            Else
                                If FastAccessPosition = 999 Then FastAccessPosition = -1
                            End If
                            If FastAccessPosition < FastOpenDbases.Count Then
                                FastAccessPosition += 1
                            End If
                            If estimate.DatabaseOfEstimate And FastAccessPosition = 999 Then FastAccessPosition = 1000
                            If FastAccessPosition = FastOpenDbases.Count Then
                                FastAccessPosition = 999
                            End If

                        ElseIf e.KeyCode = Keys.Left Then
                            ' Left walks the same cycle backwards. Without an estimate database it
                            ' goes 0,999,2,1,0. With one it goes 0,1000,999,2,1,0.
                            If FastAccessPosition = 999 Then FastAccessPosition = FastOpenDbases.Count
                            If FastAccessPosition >= 0 Then
                                FastAccessPosition -= 1
                            End If
                            If estimate.DatabaseOfEstimate And FastAccessPosition = 998 Then FastAccessPosition = FastOpenDbases.Count
                            If estimate.DatabaseOfEstimate Then
                                If FastAccessPosition = -1 Then FastAccessPosition = 1000
                            Else
                                If FastAccessPosition = -1 Then FastAccessPosition = 999
                            End If
                        End If
                        ' A column whose auto-fill table is ReferenceToInternalArticle always uses
                        ' the internal-article mode (1001), whatever the arrows chose.
                        If AutoFillList(ActiveCell.Column).TableName = "ReferenceToInternalArticle" Then FastAccessPosition = 1001
                        If Not MyAutolistTimer Is Nothing Then
                            ' Stopping and starting the timer restarts its countdown, so the
                            ' auto-list refreshes only once the keys pause.
                            MyAutolistTimer.Stop()
                            MyAutolistTimer.Start()
                        End If
                        AutoSelectBusy = False
                    Else
                        AutoSelectBusy = False
                    End If
                Else
                    ' After a mouse click or a wrapped-text edit, arrows only move the caret.
                    ' Otherwise they commit the entry and move to another cell.
                    If EditmodeInternal Then Exit Sub
                    returnLostFocusValue = EditLostFocus(sender, Nothing)
                End If

            Case Keys.Escape
                ' Escape throws the edit away: nothing is committed, and no MyEndEdit is raised.
                LeaveEditMode(EditMode)
                editBox.Dispose()
                Exit Sub
            Case Keys.F2
                EnterF2EditMode(editBox, True)
                Exit Sub
            Case Else
                Exit Sub
        End Select

        ' The follow-up runs only when the commit was accepted, that is, when no MyEndEdit handler
        ' cancelled it.
        If returnLostFocusValue Then
            Select Case e.KeyCode
                Case Keys.Enter
                    HandleMovingcursor()
                Case Keys.Tab
                    MyBase.OnKeyDown(e)
                Case Else
                    ' With OwnArrowHandling set, navigation keys go to the MyArrowHandling handler
                    ' and not to the grid.
                    If Behavior.OwnArrowHandling Then
                        Select Case e.KeyCode
                            Case Keys.Up, Keys.Down, Keys.Right, Keys.Left, Keys.PageDown, Keys.PageUp, Keys.Home, Keys.End
                                Dim EventP As New myEventParams
                                EventP.keyeventargs = e
                                RaiseEvent MyArrowHandling(Me, EventP)
                        End Select
                    Else
                        Select Case e.KeyCode
                            Case Keys.Up
                                MyBase.OnKeyDown(e)
                            Case Keys.Down
                                MyBase.OnKeyDown(e)
                            Case Keys.Right
                                MyBase.OnKeyDown(e)
                            Case Keys.Left
                                MyBase.OnKeyDown(e)
                            Case Keys.PageDown
                                MyBase.OnKeyDown(e)
                            Case Keys.PageUp
                                MyBase.OnKeyDown(e)
                            Case Keys.Home
                                MyBase.OnKeyDown(e)
                            Case Keys.End
                                MyBase.OnKeyDown(e)
                        End Select
                    End If
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Reads the tag between the first "[" and the first "]" of an auto-list entry. "B" gives the
    ''' estimate's database. Any other tag is read by Val as an index, so "[2] Foo" gives "[2] "
    ''' plus FastOpenDbases(2). Without a proper tag, the result is "".
    ''' </summary>
    Public Function SelectMyBase(Reference As String) As String
        Dim vgl As String = ""
        Dim indexstart As Integer = Reference.IndexOf("[") + 1
        Dim indexend As Integer = Reference.IndexOf("]")
        If indexstart > 0 And indexend > indexstart Then
            Reference = Reference.Substring(indexstart, indexend - indexstart)
            If Reference = "B" Then
                vgl = "Database of the Estimate"
            Else
                vgl = "[" & Val(Reference).ToString & "] " & FastOpenDbases(CInt(Val(Reference)))
            End If
        End If
        Return vgl
    End Function
    ''' <summary>
    ''' Escape or Space closes the list and discards the choice. Enter or Tab commits it, and only
    ''' Enter moves the cursor afterwards.
    ''' </summary>
    Private Sub ListKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        Dim listBox As ListBox = CType(sender, ListBox)
        Select Case e.KeyCode
            Case Keys.Escape, Keys.Space
                LeaveEditMode(ListMode)
                listBox.Dispose()
            Case Keys.Enter, Keys.Tab
                Dim accepted As Boolean = ListLostFocus(sender, Nothing)
                If accepted AndAlso e.KeyCode = Keys.Enter Then
                    HandleMovingcursor()
                End If
        End Select

        ' The click flag is cleared after every key, so it records only clicks made since the last
        ' key press.
        ListMouseClicked = False
    End Sub
    Private Sub ListMouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Me.ListMouseClicked = True
    End Sub
    Private Sub EditKeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
        Dim editBox As TextBox = CType(sender, TextBox)
        ' Inline completion runs only in columns without an auto-fill list. Returning True
        ' swallows the typed character, because the completed text already contains it.
        If AutoFillList Is Nothing OrElse Not AutoFillList.ContainsKey(ActiveCell.Column) Then
            e.Handled = EditAutoComplete(e.KeyChar)
        End If
        If Not MyAutolistTimer Is Nothing Then
            MyAutolistTimer.Stop()
            MyAutolistTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Takes the text before the caret plus the new character, finds the first entry in
    ''' ProposedFields that starts with it (ignoring case), and selects the completed tail. For
    ''' example, "ap" plus "p" with "Apple" gives the text "Apple" with "le" selected. The next key
    ''' then reads only "App", because the selected tail is left out.
    ''' </summary>
    Private Function EditAutoComplete(Optional newchar As String = "") As Boolean
        If Not Me.ProposedFields Is Nothing AndAlso Me.ProposedFields.Count > 0 Then
            Dim TotalEntry As String = myText.Text.Substring(0, myText.SelectionStart) & newchar
            If TotalEntry <> "" Then
                For i As Integer = 0 To ProposedFields.Count - 1
                    Dim currentCell As String = ProposedFields(i)
                    If currentCell.StartsWith(TotalEntry, StringComparison.OrdinalIgnoreCase) Then
                        myText.Text = currentCell
                        myText.Select(TotalEntry.Length, myText.Text.Length - TotalEntry.Length)
                        Return True
                    End If
                Next
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Commits the text box and always removes and disposes it. It returns False only when a
    ''' MyEndEdit handler cancels.
    ''' </summary>
    Private Function EditLostFocus(sender As Object, e As EventArgs, Optional ChangeAlwaysWhenAutolist As Boolean = False) As Boolean
        'Check if focus was given to the Autolist
        If Not myAutoList Is Nothing AndAlso myAutoList.Focused Then Return True
        'Determine if Value Has Changed
        Dim valueChanged As Boolean = False
        If EditMode Then
            Dim helpresult As Boolean = Not myAutoList Is Nothing
            ' The auto-list value is read while the list still exists, before the editor is torn
            ' down.
            Dim selectedvalue As String = If(helpresult, AutoFillDict.Values(myAutoList.SelectedIndex), Nothing)
            LeaveEditMode(EditMode)
            Dim values As SpreadsheetGear.Advanced.Cells.IValues = ActiveWorksheet
            Dim originalText As String = ""
            If Not ActiveCell.Text Is Nothing Then originalText = ActiveCell.Text
            If originalText <> myText.Text OrElse (ChangeAlwaysWhenAutolist AndAlso helpresult <> False) Then valueChanged = True
            Dim entryText As String = myText.Text
            ' Strips trailing CR and LF characters. "abc" followed by a line break is committed as
            ' "abc", and the stripping counts as a change.
            For checkpos As Integer = entryText.Length To 1 Step -1
                Dim G As String = Mid(entryText, checkpos, 1)
                If G <> vbCr AndAlso G <> vbLf Then
                    entryText = Strings.Left(entryText, checkpos)
                    Exit For
                End If
            Next
            If myText.Text <> entryText Then valueChanged = True
            Controls.Remove(myText)
            myText.Dispose()
            myText = Nothing
            ' For percent formats, "15%" and "15" both become 0.15, because the number is divided
            ' by 100 and written in the current culture. A format ending in "\%" shows a literal
            ' percent sign and is left alone.
            If ActiveCell.NumberFormat.EndsWith("%") AndAlso Not ActiveCell.NumberFormat.EndsWith("\%") Then
                'Dont take care of "\%"
                If entryText.EndsWith("%") Then
                    Dim WithoutPercentSign As String = entryText.Substring(0, entryText.Length - 1)
                    If IsNumeric(WithoutPercentSign) Then entryText = WithoutPercentSign
                End If
                If IsNumeric(entryText) Then
                    Dim x As Double = CDbl(entryText)
                    x /= 100
                    entryText = x.ToString
                End If
            End If
            Me.Select()
            If valueChanged Then
                Dim myEventParams As New myEventParams
                myEventParams.entry = entryText
                myEventParams.AutoListValue = selectedvalue
                ' Date cells get the OLE Automation date number as text. Input that CDate rejects
                ' is left as typed.
                If Behavior.ConvertDateEntriesToOADate Then
                    Try ' enter dates only written with two digits e.g 2.3.16 means the year 2016 not 0016
                        If ActiveCell.NumberFormatType = NumberFormatType.Date OrElse ActiveCell.NumberFormatType = NumberFormatType.DateTime Then
                            Dim myDate As DateTime = CDate(entryText)
                            myEventParams.entry = myDate.ToOADate().ToString
                        End If
                    Catch ex As Exception
                    End Try
                End If
                RaiseEvent MyEndEdit(Me, myEventParams)
                ' The handler may set cancel to reject the entry. Callers then skip moving the
                ' cursor.
                Return Not myEventParams.cancel
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Commits the validation list. Outside ListMode it returns False, so ListKeyDown then does not
    ''' move the cursor.
    ''' </summary>
    Private Function ListLostFocus(sender As Object, e As EventArgs) As Boolean
        Dim returnValue As Boolean
        Dim valuechanged As Boolean = False
        If ListMode Then
            LeaveEditMode(ListMode)
            Dim entryText As String = ""
            Select Case myList.ValidationInfo.ListKind
                Case ValidationListKind.List
                    ' In a single-choice list, an item written as "<...>" always counts as a
                    ' change, even if it was already selected.
                    If myList.ListBox.SelectedItem IsNot Nothing AndAlso (myList.OriginalSelectionDiffersFromCurrent() Or (myList.ListBox.SelectedItem.startswith("<") And myList.ListBox.SelectedItem.endswith(">"))) Then
                        valuechanged = True
                    End If
                Case ValidationListKind.MultiselectList
                    valuechanged = myList.OriginalSelectionDiffersFromCurrent()
            End Select
            If valuechanged Then
                ' The entry text is built from the selection before the list box is removed and
                ' disposed.
                entryText = myList.GetTextFromSelectedItems()
            End If
            Controls.Remove(myList.ListBox)
            myList.ListBox.Dispose()

            Me.Select()
            If valuechanged Then
                Dim myEventParams As New myEventParams
                myEventParams.entry = entryText
                RaiseEvent MyEndEdit(Me, myEventParams)
                returnValue = Not myEventParams.cancel
            Else
                returnValue = True
            End If
        End If
        Return returnValue
    End Function
    Private Sub EditDisposed(sender As Object, e As EventArgs)
        Dim editBox As TextBox = CType(sender, TextBox)
        ' Call LeaveEditMode because Dispose() was called in EditKeyDown 
        '(meaning the user pressed Escape) and LeaveEditMode won't be 
        'called on EditLostFocus since this is being called as part of Dispose.
        LeaveEditMode(EditMode)
        ' The view itself is being disposed with the box open (its window closed): it removes nothing more.
        If Disposing Then Return
        ' Removing the box and reselecting the view gives keyboard focus back to the grid.
        Controls.Remove(editBox)
        Me.Select()
    End Sub

    Private Sub EditMouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        ' A click inside the box means the user is editing there, so arrow keys must not commit
        ' (see EditKeyDown).
        EditmodeInternal = True
    End Sub

    ''' <summary>
    ''' Lets the Behavior callback decide the drop effect. Without a callback, the shift panel is
    ''' hidden and dropping is refused. The base handler runs in both cases.
    ''' </summary>
    Protected Overrides Sub OnDragOver(drgevent As System.Windows.Forms.DragEventArgs)
        If Me.Behavior.OnDropableDestination IsNot Nothing Then
            OnDropableDestination(drgevent, Nothing)
        Else
            ShiftPanel.Visible = False
            drgevent.Effect = DragDropEffects.None
        End If
        MyBase.OnDragOver(drgevent)
    End Sub

    Protected Overrides Sub OnDragDrop(drgevent As System.Windows.Forms.DragEventArgs)
        ShiftPanel.Visible = False 'Do not show before DragDrop-Routines are ready
        ' DdE holds the effect granted for drops in this view.
        drgevent.Effect = DdE '  DragDrop-Access is granted
        Dim range As SpreadsheetGear.IRange = Nothing
        Dim myMouseEventArgs As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, 0, 0, 0)
        MyBase.OnMouseUp(myMouseEventArgs) ' this is to get back DragDrop-Access
        If Me.Behavior.OnDropableDestination IsNot Nothing Then
            If OnDropableDestination(drgevent, range) Then
                ShiftPanel.Visible = False 'Do not show before DragDrop-Routines are ready
                drgevent.Effect = DdE '  DragDrop-Access is granted
                Dim handled As Boolean ' will be set by the Event to inform, if the DragDrop-Routine is ready handling, otherwise The Data is restored to the source
                ' Handlers get the dragged data and the target range. If none marks the drop as
                ' handled, the effect is reset to None.
                RaiseEvent MyDragDrop(Me, drgevent.Data, range, handled)
                If handled = False Then
                    ' Nothing took care about the DragDrop-Event, so put Data back to the source
                    drgevent.Effect = DragDropEffects.None
                End If
                ' The drag state is cleared only for drops that reached the destination logic.
                DraggedObject = Nothing
                DragAllowed = False
            End If
        End If
        MyBase.OnDragDrop(drgevent)

    End Sub

    ''' <summary>
    ''' Maps the mouse position to the cell range under it, and lets the Behavior callback decide
    ''' whether dragging may start or continue there.
    ''' </summary>
    Private Function OnDragableObject(MouseDown As Boolean) As Boolean
        Dim range As SpreadsheetGear.IRange = Nothing
        'Point relative to DraggedObject
        Dim point As Point = PointToClient(Cursor.Position)
        range = LocationToRange(point)
        Return Behavior.OnDragableObject.Invoke(range, MouseDown)
    End Function


End Class
