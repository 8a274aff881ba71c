' Extends a SpreadsheetGear workbook view with drag-and-drop, mouse handling and in-place editing,
' with the choices made by a Behavior object that supplies flags and delegates. While data is
' dragged over the control, OnDropableDestination maps the cursor to a cell and asks Behavior
' where a drop would land. It then places ShiftPanel as a line or cell highlight. OnMouseDown and
' OnMouseMove select entire rows, offer hyperlinks, open custom editors on double click and start
' outgoing drags, with MyCancelDragDropTimer able to turn a held press back into a plain
' selection. Pressing F2 while editing wrapped text cancels the native edit, reopens the entry in
' a modal frmSGEditor from MyCancelEditTimer, then cancels again so CellCancelEdit writes the
' edited text back. Fields such as DragAllowed, dragBoxFromMouseDown, RefusedRange, DraggedObject,
' TheEntry, WriteEntry and CancelEditByF2 carry state between these handlers and timers.
Imports SpreadsheetGear
Imports System.Windows.Forms
Imports System.Threading
Imports SpreadsheetGear.Shapes
Imports System.IO

Partial Public Class MyWorkbookView
    Inherits SpreadsheetGear.Windows.Forms.WorkbookView

    ''' <summary>
    ''' Returns True only when Behavior.OnDropableDestination accepts the dragged data at the cell
    ''' under the cursor, and sets drgevent.Effect and ShiftPanel to match. Selection receives the
    ''' hit cell even when Behavior refuses it, and is left unchanged when the cursor is over no
    ''' cell.
    ''' </summary>
    Private Function OnDropableDestination(ByVal drgevent As DragEventArgs, Optional ByRef Selection As SpreadsheetGear.IRange = Nothing) As Boolean
        Dim MousePosition As System.Drawing.Point
        ' The current cursor position is used instead of the event's coordinates; it is in screen
        ' space, so it is converted to client space before hit-testing.
        MousePosition = Me.PointToClient(Control.MousePosition)
        Dim R As SpreadsheetGear.IRange
        R = Me.LocationToRange(MousePosition)
        If IsNothing(R) Then
            ShiftPanel.Visible = False
            drgevent.Effect = DragDropEffects.None
            Return False
        End If
        Selection = R
        Dim startrow As Integer = 0
        Dim endrow As Integer = 0
        Dim startCol As Integer = 0
        Dim endCol As Integer = 0
        Dim dropPosition As DropPosition

        ' Behavior fills dropPosition to say whether the drop lands on the cell itself or on one
        ' of its edges or its horizontal middle.
        If Behavior.OnDropableDestination(drgevent.Data, R, dropPosition) Then

            ' For a cell drop the whole merge area is used, with exclusive ends: a merge starting
            ' at row 4 and spanning 2 rows gives startrow 4 and endrow 6. Edge positions use the
            ' single hit cell, so each end is start + 1.
            If dropPosition = DropPosition.Cell Then
                startCol = R.MergeArea.Column
                startrow = R.MergeArea.Row
                endCol = startCol + R.MergeArea.ColumnCount
                endrow = startrow + R.MergeArea.RowCount
            Else
                startCol = R.Column
                startrow = R.Row
                endCol = startCol + 1
                endrow = startrow + 1
            End If

            Dim x1, y1, x2, y2 As Double
            ' Left and Above take the top-left corner, and Right and Below take the corner one
            ' past the cell. HorizontalMiddle averages the top and bottom, so y values of 100 and
            ' 120 give 110. Cell keeps both corners for sizing. x2 and y2 stay 0 outside the last
            ' two cases.
            Select Case dropPosition
                Case DropPosition.Left, DropPosition.Above
                    Me.RangeToLocation(startrow, startCol, x1, y1)
                Case DropPosition.Right, DropPosition.Below
                    Me.RangeToLocation(endrow, endCol, x1, y1)
                Case DropPosition.HorizontalMiddle
                    Me.RangeToLocation(startrow, startCol, x1, y1)
                    Me.RangeToLocation(endrow, endCol, x2, y2)
                    y1 = (y1 + y2) / 2
                Case DropPosition.Cell
                    Me.RangeToLocation(startrow, startCol, x1, y1)
                    Me.RangeToLocation(endrow, endCol, x2, y2)
            End Select
            Dim hx, hy As Double
            ' With four or two panes, each point is shifted by the split boundary's position minus
            ' the position of the scrolling pane's first visible cell (pane 3 or pane 1). With hx
            ' 200 and x 500, an x1 of 520 becomes 220.
            If Me.ActiveWorksheetWindowInfo.Panes.Count = 4 Then
                Me.RangeToLocation(Me.ActiveWorksheetWindowInfo.SplitRows, Me.ActiveWorksheetWindowInfo.SplitColumns, hx, hy, SpreadsheetGear.Controls.RangeLocationFlags.LowerRight)
                Dim x, y As Double
                Me.RangeToLocation(Me.ActiveWorksheetWindowInfo.Panes.Item(3).ScrollRow, Me.ActiveWorksheetWindowInfo.Panes.Item(3).ScrollColumn, x, y, SpreadsheetGear.Controls.RangeLocationFlags.LowerRight)
                x1 = x1 + hx - x
                y1 = y1 + hy - y
                x2 = x2 + hx - x
                y2 = y2 + hy - y
            ElseIf Me.ActiveWorksheetWindowInfo.Panes.Count = 2 Then
                Me.RangeToLocation(Me.ActiveWorksheetWindowInfo.SplitRows, Me.ActiveWorksheetWindowInfo.SplitColumns, hx, hy, 0)
                Dim x, y As Double
                Me.RangeToLocation(Me.ActiveWorksheetWindowInfo.Panes.Item(1).ScrollRow, Me.ActiveWorksheetWindowInfo.Panes.Item(1).ScrollColumn, x, y, 0)
                x1 = x1 + hx - x
                y1 = y1 + hy - y
                x2 = x2 + hx - x
                y2 = y2 + hy - y
            End If

            ' Above, Below and HorizontalMiddle draw a 4-pixel bar across the full width at y1.
            ' Left and Right draw a 4-pixel bar down the full height at x1. Cell covers the target
            ' area, and only that case sets BackColor.
            Select Case dropPosition
                Case DropPosition.Above, DropPosition.Below, DropPosition.HorizontalMiddle
                    ShiftPanel.Size = New System.Drawing.Size(Me.Width, 4)
                    ShiftPanel.Location = New System.Drawing.Point(0, CInt(y1))
                Case DropPosition.Right, DropPosition.Left
                    ShiftPanel.Size = New System.Drawing.Size(4, Me.Height)
                    ShiftPanel.Location = New System.Drawing.Point(CInt(x1), 0)
                Case DropPosition.Cell
                    ShiftPanel.Size = New System.Drawing.Size(CInt(x2 - x1), CInt(y2 - y1))
                    ShiftPanel.Location = New System.Drawing.Point(CInt(x1), CInt(y1))
                    ShiftPanel.BackColor = System.Drawing.Color.Transparent
            End Select
            ShiftPanel.Visible = True
            drgevent.Effect = Me.DdE
            Return True
        Else
            ShiftPanel.Visible = False
            drgevent.Effect = DragDropEffects.None
            Return False
        End If
    End Function

    ''' <summary>
    ''' Hides the marker, then sends the base view a synthetic left-button mouse-up at client point
    ''' (0,0). Because it calls MyBase directly, this class's OnMouseUp does not run, so
    ''' AFterMouseUp and MyDoubleClick are not raised here.
    ''' </summary>
    Protected Overrides Sub OnDragLeave(e As EventArgs)
        ShiftPanel.Visible = False
        MyBase.OnDragLeave(e)
        Dim m As System.Windows.Forms.MouseEventArgs
        m = New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)
        MyBase.OnMouseUp(m)
    End Sub
    Protected Overrides Sub OnDragEnter(ByVal drgevent As DragEventArgs)
        ' Behavior.OnDropableDestination is a delegate; when it is unset, every drag entering the
        ' control is refused.
        If Not Behavior.OnDropableDestination Is Nothing Then
            Me.OnDropableDestination(drgevent)
        Else
            ShiftPanel.Visible = False
            drgevent.Effect = DragDropEffects.None
        End If
        MyBase.OnDragEnter(drgevent)
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: double-click suppression, entire-row selection, own-edit
    ''' double-click checks, the hyperlink prompt, opening an own editor, then drag preparation.
    ''' Several branches exit before the base handler runs, and setting DoBaseMouseDown to True
    ''' skips the base call at the end.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim DoBaseMouseDown As Boolean = False
        If e.Button = MouseButtons.Left Then
            ' With NoDoubleClick set and no own editor, the second click of a double click is
            ' swallowed without reaching the base view.
            If Me.Behavior.NoDoubleClick And Not Behavior.OwnEdit Then If e.Clicks = 2 Then Exit Sub
            ' Rows from MinRowForSelectedEntireRows up to MaxrowForSelectedEntireRows (inclusive)
            ' are eligible, and -1 means no upper limit. With a minimum of 2 and a maximum of -1,
            ' clicking row 5 selects the whole of row 5. The base mouse-down is then skipped,
            ' leaving that selection in place.
            If Behavior.SelectEntireRows AndAlso Cursor <> Cursors.Hand Then
                Dim MousePosition As System.Drawing.Point
                MousePosition = Me.PointToClient(Control.MousePosition)
                Dim R As SpreadsheetGear.IRange
                R = Me.LocationToRange(MousePosition)
                If R IsNot Nothing AndAlso R.RowCount = 1 AndAlso R.Row >= Behavior.MinRowForSelectedEntireRows AndAlso (Behavior.MaxrowForSelectedEntireRows = -1 Or R.Row <= Behavior.MaxrowForSelectedEntireRows) Then
                    RangeSelection = R.EntireRow
                    Me.Refresh()
                    DoBaseMouseDown = True
                    RaiseEvent MyEntireRowSelected(Me)
                End If
            End If

            ' DoubleClicked makes OnMouseUp raise MyDoubleClick, even when the checks below end
            ' the method early. The method stops without base processing when double clicks are
            ' disabled, when the locked active cell may not be edited, when the selection spans
            ' several columns, or when editing is off.
            If (Me.Behavior.OwnEdit) AndAlso (e.Clicks = 2) Then
                DoubleClicked = True
                If (Behavior.NoDoubleClick Or (ActiveCell.Locked And Not Behavior.AllowEditingInLockedCells) Or
                RangeSelection.ColumnCount > 1 Or Not Behavior.AllowEditing) Then Exit Sub
            End If
            ' On a single click only ftp:, ftps: and file: hyperlinks are offered; http:, https:
            ' and mailto: leave GotoUrl empty. Prefixes are tested on a lower-cased copy, but the
            ' trimmed address in its own casing is what gets started.
            Dim GotoUrl As String = ""
            Select Case e.Clicks
                Case 1
                    Dim hrange As SpreadsheetGear.IRange = Nothing
                    Try
                        hrange = Me.LocationToRange(e.Location)
                        If hrange IsNot Nothing Then
                            If hrange.Hyperlinks.Count > 0 Then
                                Dim hyperlinkaddress As String = hrange.Hyperlinks(0).Address.ToLower.Trim
                                If hyperlinkaddress.StartsWith("http:") OrElse hyperlinkaddress.StartsWith("https:") Then
                                ElseIf hyperlinkaddress.StartsWith("ftp:") Then
                                    GotoUrl = hrange.Hyperlinks(0).Address.Trim
                                ElseIf hyperlinkaddress.StartsWith("ftps:") Then
                                    GotoUrl = hrange.Hyperlinks(0).Address.Trim
                                ElseIf hyperlinkaddress.StartsWith("file:") Then
                                    GotoUrl = hrange.Hyperlinks(0).Address.Trim
                                ElseIf hyperlinkaddress.StartsWith("mailto:") Then
                                End If
                            End If
                        End If
                        ' Any exception from hit-testing, the prompt or Process.Start is absorbed,
                        ' and the click then continues normally.
                        If GotoUrl <> "" AndAlso MessageBox.Show(Me, "Open " & GotoUrl & " ?", "Hyperlink", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            Process.Start(GotoUrl)
                        End If
                    Catch
                    End Try
            End Select
            If Behavior.OwnEdit And Behavior.AllowEditing Then
                Select Case e.Clicks
                    Case 1
                        ' A single click first lets EditLostFocus close any open own editor; if
                        ' that returns False, the click is dropped.
                        If Not EditLostFocus(Nothing, Nothing, False) Then Exit Sub
                    Case 2
                        Dim ActualPoint As System.Drawing.Point
                        ActualPoint = Me.PointToClient(Control.MousePosition)
                        Dim pointRange As SpreadsheetGear.IRange
                        pointRange = Me.LocationToRange(ActualPoint)
                        If pointRange Is Nothing Then Exit Sub
                        ' The editor is chosen by the active cell's column: a StructuredList
                        ' column opens StructuredListBox, a ValidationList column opens a list
                        ' box, a formula shown as formula switches to native editing, and anything
                        ' else opens the own textbox. In each own-editor case the base view gets a
                        ' copy of the event with Clicks set to 1, never the double click itself.
                        If Not StructuredList Is Nothing AndAlso StructuredList.ContainsKey(Me.ActiveCell.Column) Then
                            Dim mixe As New System.Windows.Forms.MouseEventArgs(e.Button, 1, e.X, e.Y, e.Delta)
                            MyBase.OnMouseDown(mixe)
                            Dim allowedMnemonics As List(Of String) = GetAllowedMnemonics()
                            Me.StructuredListForm = New StructuredListBox(Me.StructuredList.Item(Me.ActiveCell.Column).OverheadSheet, Me.StructuredList.Item(Me.ActiveCell.Column).ShowWhat, Me.ActiveWorksheetWindowInfo.Zoom, GetMnemonicFromCell(Me.ActiveCell), Me, allowedMnemonics)
                            Me.StructuredListForm.Show(Me.Parent)
                            Exit Sub
                        ElseIf Not Me.ValidationList Is Nothing AndAlso Me.ValidationList.ContainsKey(Me.ActiveCell.Column) Then
                            Dim mixe As New System.Windows.Forms.MouseEventArgs(e.Button, 1, e.X, e.Y, e.Delta)
                            MyBase.OnMouseDown(mixe)
                            Dim cellValue As String
                            cellValue = Me.ActiveCell.Text
                            CreateMyListbox(cellValue)
                            Exit Sub
                        ElseIf Not Behavior.ShowValueInEditControl AndAlso Me.ActiveCell.Formula.StartsWith("=") Then
                            Behavior.OwnEdit = False
                            SwitchedToNative = True
                        Else
                            Dim mixe As New System.Windows.Forms.MouseEventArgs(e.Button, 1, e.X, e.Y, e.Delta)
                            MyBase.OnMouseDown(mixe)
                            Dim s As String
                            ' Date formats give a short date from the OA date value, and time
                            ' formats give the full date and time. Percent formats (ending in %
                            ' but not an escaped \%) multiply numbers by 100, so 0.25 shows as 25.
                            ' Other values get line feeds turned into CR LF. Any conversion
                            ' failure yields an empty string.
                            Select Case Me.ActiveCell.NumberFormatType
                                Case NumberFormatType.Date
                                    Try
                                        s = DateTime.FromOADate(CDbl(Me.ActiveCell.Value)).ToString("d")
                                    Catch ex As Exception
                                        s = ""
                                    End Try
                                Case NumberFormatType.Time, NumberFormatType.DateTime
                                    Try
                                        s = DateTime.FromOADate(CDbl(Me.ActiveCell.Value)).ToString()
                                    Catch ex As Exception
                                        s = ""
                                    End Try
                                Case Else
                                    Try
                                        If Me.ActiveCell.NumberFormat.EndsWith("%") AndAlso
                                                Not Me.ActiveCell.NumberFormat.EndsWith("\%") AndAlso
                                                IsNumeric(Me.ActiveCell.Value) Then
                                            s = (Me.ActiveCell.Value * 100).ToString
                                        Else
                                            s = ReplaceChar10by13Plus10(Me.ActiveCell.Value.ToString)
                                        End If
                                    Catch
                                        s = ""
                                    End Try
                            End Select
                            If Not Behavior.ShowValueInEditControl AndAlso Me.ActiveCell.HasFormula Then s = Me.ActiveCell.Formula
                            ' TakeTextFromFormula may swap numeric text for a formula stored in
                            ' the cell comment before the textbox is created.
                            TakeTextFromFormula(s)
                            CreateMyTextbox(s)
                            ' EditmodeInternal records whether the editor opened with any text.
                            If s.Length = 0 Then
                                EditmodeInternal = False
                            Else
                                EditmodeInternal = True
                            End If
                            Exit Sub
                        End If
                End Select
            End If
            ' On a single press over a draggable object, a box of SystemInformation.DragSize is
            ' centred on the press, and OnMouseMove starts the drag only once the cursor leaves
            ' it. A 4x4 drag size at (100,50) gives a box starting at (98,48).
            If Not Behavior.OnDragableObject Is Nothing Then
                Select Case e.Clicks
                    Case 1
                        If OnDragableObject(True) Then
                            Me.DragAllowed = True
                            Dim dragSize As Size = SystemInformation.DragSize
                            dragBoxFromMouseDown = New Rectangle(New Point(e.X - (dragSize.Width / 2),
                                                                           e.Y - (dragSize.Height / 2)), dragSize)
                            ' The pressed cell goes into RefusedRange and a 500 ms timer starts.
                            ' If no drag has begun when the timer fires,
                            ' MyCancelDragDropTimer_Tick selects that cell instead. The base
                            ' mouse-down is skipped so the current selection stays in place for
                            ' the drag.
                            If Behavior.DragSelectedRange Then
                                Dim ActualPoint As System.Drawing.Point
                                ActualPoint = Me.PointToClient(Control.MousePosition)
                                RefusedRange = Me.LocationToRange(ActualPoint)
                                MyCancelDragDropTimer.Interval = 500
                                MyCancelDragDropTimer.Start()
                                DoBaseMouseDown = True
                            End If
                        Else
                            Me.DragAllowed = False
                        End If
                End Select
            End If
        End If
        If Not DoBaseMouseDown Then MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' Acts only on numeric text in a cell that has a comment, and the comment layout accepted
    ''' depends on the workbook name. For "Minutes", the formula runs from the first "=" after
    ''' "[Formula]:" up to the next line feed, and is not taken without a following line feed. For
    ''' "WBS", the whole comment must be a single-line formula. For example, a comment
    ''' "[Formula]:=2*3" followed by a line feed turns text "6" into "=2*3".
    ''' </summary>
    Private Sub TakeTextFromFormula(ByRef text As String)
        'Taking the value from underlying formula if it is the same as the displayed value
        If Not Me.ActiveCell.Comment Is Nothing Then
            If IsNumeric(text) Then
                Dim comment As String = Me.ActiveCell.Comment.ToString
                Dim i As Integer = comment.IndexOf("[Formula]:")
                If i >= 0 AndAlso ActiveWorkbook.Name = "Minutes" Then
                    comment = comment.Substring(i)
                    i = comment.IndexOf("=")
                    If i > 0 Then
                        comment = comment.Substring(i)
                        i = comment.IndexOf(vbLf)
                        If i > 0 Then
                            comment = comment.Substring(0, i)
                            If isCommentEqualsToValue(comment, text) Then
                                text = comment
                                Exit Sub
                            End If
                        End If
                    End If
                ElseIf comment.StartsWith("=") AndAlso Not comment.Contains(vbLf) AndAlso
                    ActiveWorkbook.Name = "WBS" Then
                    If isCommentEqualsToValue(comment, text) Then
                        text = comment
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes carriage returns and every "=" from the comment, evaluates both strings with
    ''' Evaluate, and returns False if either step throws. The result is True only when both
    ''' produced values and they agree after rounding to 8 decimals, so 0.1+0.2 matches 0.3.
    ''' </summary>
    Private Function isCommentEqualsToValue(commentFmla As String, valueText As String) As Boolean
        ' This value stays in place when Evaluate fails or yields Nothing, and the final test then
        ' returns False.
        Dim doubleValueFromComment As Double = -86623323.222
        Dim result As Object = Nothing
        Try
            Dim evaluationString As String = commentFmla.Replace(ChrW(13), "").Replace("=", "")
            If Evaluate(evaluationString, result) AndAlso Not IsNothing(result) Then
                doubleValueFromComment = CDbl(result)
            End If
        Catch
            Return False
        End Try
        Dim doubleValueFromValue As Double = -86623323.222
        result = Nothing
        Try
            If Evaluate(valueText, result) AndAlso Not IsNothing(result) Then
                doubleValueFromValue = CDbl(result)
            End If
        Catch
            Return False
        End Try
        If doubleValueFromComment <> -86623323.222 AndAlso doubleValueFromValue <> -86623323.222 AndAlso Math.Round(doubleValueFromComment, 8) = Math.Round(doubleValueFromValue, 8) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' A drag starts only with the left button held, DragAllowed set, and the cursor outside
    ''' dragBoxFromMouseDown. Starting it stops the press timer and clears RefusedRange so the timer
    ''' cannot replace the drag with a selection. DoDragDrop blocks until the drop ends, and
    ''' DraggedObject is set only for that span. The outer Catch absorbs every exception, including
    ''' the one rethrown after a failed drag.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        Try
            MyBase.OnMouseMove(e)
            If Not Behavior.OnDragableObject Is Nothing Then
                If e.Button = MouseButtons.Left Then
                    If Me.DragAllowed AndAlso dragBoxFromMouseDown <> Rectangle.Empty And Not dragBoxFromMouseDown.Contains(e.X, e.Y) Then
                        MyCancelDragDropTimer.Stop()
                        RefusedRange = Nothing
                        'End the drag-wait, because it should begin a drag
                        Try
                            DraggedObject = Behavior.GetDragObject.Invoke
                            Dim result As DragDropEffects = Me.DoDragDrop(Me.DraggedObject, Me.DdE)
                            Me.DraggedObject = Nothing

                            Me.DragAllowed = False
                            Me.FindForm.BringToFront()
                            If result <> DragDropEffects.None Then RaiseEvent MyDragDropCompleted(Me, result)
                        Catch ex As Exception
                            Me.DraggedObject = Nothing
                            Me.DragAllowed = False
                            Throw ex
                        End Try
                    End If

                ElseIf e.Button = 0 Then
                    ' With no button held, hovering over a draggable object shows
                    ' Behavior.DragCursor.
                    If OnDragableObject(False) Then Me.Cursor = Behavior.DragCursor
                End If
            End If
            If Not Me.MyCursor Is Nothing Then
                Dim ActualPoint As System.Drawing.Point
                ActualPoint = Me.PointToClient(Control.MousePosition)
                Dim pointRange As SpreadsheetGear.IRange
                pointRange = Me.LocationToRange(ActualPoint)
                If Behavior.OnLinkableObject(pointRange) Then
                    Me.Cursor = Me.MyCursor
                End If
            End If


            ' The format-painter check runs last, so its arrow cursor overrides the drag and link
            ' cursors set earlier in this method.
            If Not _iMyWWMainform Is Nothing AndAlso _iMyWWMainform.FormatPainter.Data AndAlso Behavior.AllowFormatPainting Then
                Cursor = Cursors.UpArrow
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs the base handler, clears DraggedObject, and calls the AFterMouseUp delegate with its
    ''' exceptions absorbed. It then raises MyDoubleClick once for a double click recorded in
    ''' OnMouseDown while OwnEdit was on.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        DraggedObject = Nothing

        Try
            If Not Me.AFterMouseUp Is Nothing Then
                Me.AFterMouseUp.Invoke()
            End If
        Catch
        End Try
        If (Behavior.OwnEdit) AndAlso (DoubleClicked) Then
            DoubleClicked = False
            Dim args As New myEventParams
            RaiseEvent MyDoubleClick(Me, args)

        End If
    End Sub

    ''' <summary>
    ''' Saves the scrollbar visibility into HorizontalScroll and VerticalScroll before hiding both
    ''' bars, and LeaveEditMode restores from those fields. Calls must pair: a second EnterEditMode
    ''' without a LeaveEditMode in between would save the already hidden state.
    ''' </summary>
    Private Sub EnterEditMode(ByRef EditOrListMode As Boolean)
        EditOrListMode = True
        If Not Me.ContextMenuStrip Is Nothing Then
            ContextMenuStrip.Enabled = False
        End If
        If Not Me.Mainform Is Nothing Then
            Mainform.RemoveCopyPasteShortcuts(True)
        End If
        Me.HorizontalScroll = Me.ActiveWorkbook.WindowInfo.DisplayHorizontalScrollBar
        Me.VerticalScroll = Me.ActiveWorkbook.WindowInfo.DisplayVerticalScrollBar
        Me.ActiveWorkbook.WindowInfo.DisplayVerticalScrollBar = False
        Me.ActiveWorkbook.WindowInfo.DisplayHorizontalScrollBar = False
    End Sub

    ''' <summary>
    ''' Re-enables the context menu and copy/paste shortcuts, and restores the scrollbars while
    ''' ignoring errors. When an auto list exists, it unhooks the list's handler and disposes both
    ''' the list and myPanel.
    ''' </summary>
    Private Sub LeaveEditMode(ByRef EditOrListMode As Boolean)
        EditOrListMode = False
        If Not Me.ContextMenuStrip Is Nothing Then
            ContextMenuStrip.Enabled = True
        End If
        If Not Me.Mainform Is Nothing Then Mainform.AddCopyPasteShortcuts()
        Try
            Me.ActiveWorkbook.WindowInfo.DisplayVerticalScrollBar = Me.VerticalScroll
            Me.ActiveWorkbook.WindowInfo.DisplayHorizontalScrollBar = Me.HorizontalScroll
        Catch
        End Try
        If Not myAutoList Is Nothing Then
            RemoveHandler myAutoList.SelectedIndexChanged, AddressOf AutoListSelectedIndexChanged
            myAutoList.Dispose()
            myPanel.Dispose()
            myAutoList = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Deletes shapes on the sheet with the same name, then adds a button inset into the single
    ''' cell at rng's top-left corner. Margins are 2% on the left and top, and width and height are
    ''' 96%. A column spanning 100 to 150 points gives left 101 and width 48.
    ''' </summary>
    Public Function AddButton(rng As SpreadsheetGear.IRange, Text As String, Name As String) As SpreadsheetGear.Shapes.IShape
        For Each sh As SpreadsheetGear.Shapes.IShape In rng.Worksheet.Shapes
            If sh.Name = Name Then
                sh.Delete()
            End If
        Next
        Dim leftleft, rightright As Double
        leftleft = rng.Worksheet.WindowInfo.ColumnToPoints(rng.Column)
        rightright = rng.Worksheet.WindowInfo.ColumnToPoints(rng.Column + 1)
        Dim toptop, bottombottom As Double
        toptop = rng.Worksheet.WindowInfo.RowToPoints(rng.Row)
        bottombottom = rng.Worksheet.WindowInfo.RowToPoints(rng.Row + 1)

        Dim showLeft, showWidth, showTop, ShowHeight As Double
        showLeft = leftleft + (rightright - leftleft) * 0.2 / 10
        showWidth = (rightright - leftleft) * 9.6 / 10
        showTop = toptop + (bottombottom - toptop) * 0.2 / 10
        ShowHeight = (bottombottom - toptop) * 9.6 / 10

        Dim but As SpreadsheetGear.Shapes.IShape
        but = rng.Worksheet.Shapes.AddFormControl(FormControlType.Button, showLeft, showTop, showWidth, ShowHeight)
        but.TextFrame.Characters.Text = Text
        but.TextFrame.Characters.Font.Size = 9
        but.Name = Name
        Return but
    End Function

    Private Sub MyWorkbookView_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Keeps chkExtraWindow 17 pixels in from the bottom-right corner; sender is accessed
        ' late-bound.
        chkExtraWindow.Location = New Point(sender.Width - 17, sender.Height - 17)
    End Sub

    ''' <summary>
    ''' Acts only on cancels started by the F2 path. The first cancel (WriteEntry False) stores the
    ''' typed entry in TheEntry, and the second puts the dialog's text back as the entry. Clearing
    ''' CancelEditByF2 limits this to one cancel per request.
    ''' </summary>
    Private Sub CustomVW_CellCancelEdit(sender As Object, e As SpreadsheetGear.Windows.Forms.CellCancelEditEventArgs) Handles Me.CellCancelEdit
        If Me.CancelEditByF2 Then
            If Me.WriteEntry Then
                e.Entry = Me.TheEntry
            Else
                Me.TheEntry = e.Entry
            End If
            e.Cancel = True
            Me.CancelEditByF2 = False
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' The key comes from the message's WParam, which holds the virtual-key code without
        ' modifier bits. The cell must be wrapped and hold text or be empty.
        Dim mykey As Keys = msg.WParam.ToInt32
        If mykey = Keys.F2 AndAlso Me.IsEditing AndAlso (Me.ActiveCell.ValueType = SpreadsheetGear.ValueType.Text Or
            Me.ActiveCell.ValueType = SpreadsheetGear.ValueType.Empty) AndAlso Me.ActiveCell.WrapText Then

            WriteEntry = False
            Me.CancelEditByF2 = True
            Me.CancelEdit()
            ' The 200 ms timer opens the dialog after this cancel has finished, and returning True
            ' consumes the key.
            MyCancelEditTimer.Interval = 200
            MyCancelEditTimer.Enabled = True
            Return True
        Else
            Return MyBase.ProcessCmdKey(msg, keyData)
        End If
    End Function

    ''' <summary>
    ''' The timer is one-shot. In the first phase it shows the dialog with the entry's line feeds
    ''' converted to CR LF. If the dialog is validated, it sets WriteEntry, cancels again so
    ''' CellCancelEdit writes the text back, and restarts itself. That next tick sees WriteEntry
    ''' True and only stops. The dialog is disposed after its result is read.
    ''' </summary>
    Private Sub MyCancelEditTimer_Tick(sender As Object, e As EventArgs) Handles MyCancelEditTimer.Tick
        MyCancelEditTimer.Enabled = False
        If Me.WriteEntry = False Then
            Dim editor As frmSGEditor = HandleEditDialog(Me.ReplaceChar10by13Plus10(Me.TheEntry))
            If editor.WasValidated Then
                Me.WriteEntry = True
                Me.TheEntry = editor.EditedString
                Me.CancelEditByF2 = True
                Me.CancelEdit()
                MyCancelEditTimer.Interval = 200
                MyCancelEditTimer.Enabled = True
            End If
            editor.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Places the modal dialog at the active cell's client position, pulled back so it fits inside
    ''' the view. With a view 600 wide and a dialog 300 wide, a is limited to 300, and a dialog
    ''' wider than the view sits at 0. GetLock and ReleaseLock surround the modal call, and the
    ''' caller disposes the returned form.
    ''' </summary>
    Private Function HandleEditDialog(TextToEdit As String) As frmSGEditor
        Dim FormDialog As New frmSGEditor
        Dim myWWinfo As SpreadsheetGear.IWorksheetWindowInfo = Me.ActiveWorksheetWindowInfo
        Me.GetLock()
        Dim a, b, c, d As Int32
        GetCoordinatesOfActivecell(a, b, c, d, Nothing)

        If a + FormDialog.Size.Width > Size.Width Then a = Math.Max(0, Size.Width - FormDialog.Size.Width)
        If c + FormDialog.Size.Height > Size.Height Then c = Math.Max(0, Size.Height - FormDialog.Size.Height)
        FormDialog.StartPosition = FormStartPosition.Manual
        FormDialog.Location = Me.PointToScreen(New Point(a, c))
        FormDialog.EditedString = TextToEdit
        FormDialog.ShowDialog(Me)
        Me.ReleaseLock()
        Return FormDialog
    End Function

    ''' <summary>
    ''' Turns each line feed into CR LF, then repeatedly collapses double carriage returns until the
    ''' length stops shrinking. "a" LF "b" becomes "a" CR LF "b", and an existing CR LF stays a
    ''' single CR LF. Lone carriage returns are kept.
    ''' </summary>
    Private Function ReplaceChar10by13Plus10(SourceString As String) As String
        ReplaceChar10by13Plus10 = ""
        For i As Integer = 1 To Len(SourceString)
            Dim temp As String

            temp = Mid(SourceString, i, 1)
            If temp = Chr(10) Then
                ReplaceChar10by13Plus10 = ReplaceChar10by13Plus10 & Chr(13) & Chr(10)
            Else
                ReplaceChar10by13Plus10 = ReplaceChar10by13Plus10 & Mid(SourceString, i, 1)
            End If
        Next
        Dim l As Integer = Len(ReplaceChar10by13Plus10)
        ReplaceChar10by13Plus10 = ReplaceChar10by13Plus10.Replace(Chr(13) & Chr(13), Chr(13))
        While Len(ReplaceChar10by13Plus10) < l
            l = Len(ReplaceChar10by13Plus10)
            ReplaceChar10by13Plus10 = ReplaceChar10by13Plus10.Replace(Chr(13) & Chr(13), Chr(13))
        End While

    End Function

    ''' <summary>
    ''' True only while DoDragDrop runs inside OnMouseMove, because DraggedObject is cleared after
    ''' the drop and again on mouse-up.
    ''' </summary>
    Public Function IsDragging() As Boolean
        If DraggedObject Is Nothing Then Return False Else Return True
    End Function

    Public Sub ShowEditButton(enabled As Boolean)
        ' The picture box is created on the first call and reused afterwards. The image shows
        ' stabilo_vert_16 when enabled and stabilo_rouge_16 otherwise, and the box is left at 7
        ' pixels from the edge.
        If EditPicture Is Nothing Then
            EditPicture = New PictureBox
            EditPicture.Image = My.Resources.stabilo_vert_16
            EditPicture.Parent = Me
            EditPicture.Height = 16
            EditPicture.Width = 16
            EditPicture.Cursor = Cursors.Arrow
            EditPicture.Top = 2
            EditPicture.Left = 2
        End If
        If enabled Then
            EditPicture.Image = My.Resources.stabilo_vert_16
        Else
            EditPicture.Image = My.Resources.stabilo_rouge_16
        End If
        EditEnabled = enabled
        EditPicture.Top = 2
        EditPicture.Left = 7
    End Sub

    ''' <summary>
    ''' Toggles EditEnabled, refreshes the image, then notifies listeners.
    ''' </summary>
    Private Sub EditPicture_clicked() Handles EditPicture.Click
        EditEnabled = Not EditEnabled
        ShowEditButton(Me.EditEnabled)
        RaiseEvent MyEditEnabledChanged(Me)
    End Sub

    ''' <summary>
    ''' Fires 500 ms after a press with DragSelectedRange set. RefusedRange is still set only if
    ''' OnMouseMove has not started a drag, and in that case the drag is disallowed and the pressed
    ''' cell becomes the selection.
    ''' </summary>
    Private Sub MyCancelDragDropTimer_Tick(sender As Object, e As EventArgs) Handles MyCancelDragDropTimer.Tick
        MyCancelDragDropTimer.Stop()
        If RefusedRange Is Nothing Then Exit Sub
        Me.DragAllowed = False
        Me.RangeSelection = RefusedRange
        Me.Cursor = Cursors.Default
    End Sub

End Class
