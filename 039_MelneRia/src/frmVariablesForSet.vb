''' <summary>
''' Edits a semicolon-separated list of name=value pairs in two linked views: a free-text box and a
''' two-column SpreadsheetGear sheet. The shared field variablesForTheSet carries the data between
''' them. FillInWorkbook turns that string into sheet rows, and BuildStringFromList turns the rows
''' back into the string. Timer1 finishes setup after Load and sets formloaded, which the focus and
''' cell-edit handlers check before syncing. Timer2 re-parses the typed text after a 250 ms pause,
''' and Timer3 rebuilds the text after a cell edit. Enter stores the cleaned text and sets
''' okPressed, while Escape closes without touching the public fields.
''' </summary>
Public Class frmVariablesForSet
    ''' <summary>
    ''' Result string read after the form closes; while the form is open it is also the working copy
    ''' that both views sync through.
    ''' </summary>
    Public variablesForTheSet As String = ""
    ''' <summary>
    ''' Set only by the Enter handlers, so a close by Escape or by any other means leaves it False.
    ''' </summary>
    Public okPressed As Boolean = False
    ''' <summary>
    ''' Stays False until Timer1's first tick, so focus and cell-edit events raised during
    ''' construction and the first focus do not start a sync.
    ''' </summary>
    Private formloaded As Boolean = False
    ''' <summary>
    ''' When True, a QEval entry with value 1 is added whenever the list lacks one, both in the
    ''' sheet rows and in the rebuilt string.
    ''' </summary>
    Private _mustHandleEvaluatedQuantity As Boolean = False
    ''' <summary>
    ''' Caret position requested by the caller; -1 in either this or the length means the caret goes
    ''' to the end of the text.
    ''' </summary>
    Private theSelectionStart As Integer = -1
    Private theSelectionLenght As Integer = -1

    ''' <summary>
    ''' When the culture's decimal separator is a comma, a numpad decimal key is re-raised as
    ''' Oemcomma, and KeysDecimal records this so the matching KeyUp and KeyPress are translated the
    ''' same way.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        If e.KeyCode = Keys.Decimal And My.Application.Culture.NumberFormat.NumberDecimalSeparator = "," Then
            Dim changedKeys As New KeyEventArgs(Keys.Oemcomma)
            KeysDecimal = True
            MyBase.OnKeyDown(changedKeys)
        Else
            KeysDecimal = False
            MyBase.OnKeyDown(e)
        End If
    End Sub
    ''' <summary>
    ''' Translates the key only when the matching KeyDown set KeysDecimal, so both events of one
    ''' keystroke report the same key.
    ''' </summary>
    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        If e.KeyCode = Keys.Decimal And KeysDecimal Then
            Dim changedKeys As New KeyEventArgs(Keys.Oemcomma)
            MyBase.OnKeyUp(changedKeys)
        Else
            MyBase.OnKeyUp(e)
        End If
    End Sub
    ''' <summary>
    ''' Swaps the '.' character for ',' under the same condition, so the typed character matches the
    ''' remapped key.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        If e.KeyChar = "." And KeysDecimal Then
            e.KeyChar = ","
        End If
        MyBase.OnKeyPress(e)
    End Sub

    ''' <summary>
    ''' Set on each form-level KeyDown and read by the KeyUp and KeyPress overrides that follow it.
    ''' </summary>
    Private KeysDecimal As Boolean = False
    Public Sub New(ByVal stringVariablesForTheSet As String, ByVal mustHandleEvaluatedQuantity As Boolean, ByVal selStart As Integer, ByVal selLenght As Integer)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ' Ajouter une initialisation quelconque après l'appel InitializeComponent().
        variablesForTheSet = stringVariablesForTheSet
        _mustHandleEvaluatedQuantity = mustHandleEvaluatedQuantity

        ' Width of 200 and height of 5 are the lower bounds; the real height is computed below.
        Me.MinimumSize = New Size(200, 5)
        wbViewListOfVariablesForSet.ActiveWorkbookSet.BackgroundCalculation = False
        ' Minimum Set Height
        Dim minimumHeight As Integer = 100 + TextBoxEditedVariablesForSet.Height + 5
        ' Running size
        Dim workingHeight As Integer = 0
        ' Number of used Rows
        Dim lastUsedRow As Integer = 0
        ' Fit the Sheet to number of rows 
        wbViewListOfVariablesForSet.ActiveWorksheet.Unprotect("")
        lastUsedRow = FillInWorkbook()
        ' Any count below 5 is raised or lowered to 3; for example, 0, 1 or 4 rows all size the
        ' form as 3 rows.
        If lastUsedRow < 5 Then lastUsedRow = 3
        ' Allows 20 pixels per row plus the text box and a 5-pixel margin; with 3 rows this gives
        ' 65 plus the text box height.
        workingHeight = lastUsedRow * 20 + TextBoxEditedVariablesForSet.Height + 5
        ' if HeightCalculated is larger than the default 
        If workingHeight < minimumHeight Then
            Me.Height = workingHeight
        Else
            Me.Height = minimumHeight
        End If
        wbViewListOfVariablesForSet.ActiveWorkbookWindowInfo.DisplayVerticalScrollBar = True
        Me.Width = 455
        ' Set the visibility to the formulainput area
        wbViewListOfVariablesForSet.Visible = True
        ' Set the borders
        With wbViewListOfVariablesForSet.ActiveWorksheet.Range("A1:B100")
            ' Unlocking A1:B100 keeps these cells editable after Protect is called again, while
            ' all other cells stay locked.
            .Locked = False
            .Borders(SpreadsheetGear.BordersIndex.InsideVertical).LineStyle = SpreadsheetGear.LineStyle.Continous
            .Borders(SpreadsheetGear.BordersIndex.InsideVertical).Color = SpreadsheetGear.Colors.LightGray
            .Borders(SpreadsheetGear.BordersIndex.InsideHorizontal).LineStyle = SpreadsheetGear.LineStyle.Continous
            .Borders(SpreadsheetGear.BordersIndex.InsideHorizontal).Color = SpreadsheetGear.Colors.LightGray
        End With
        ' show from row 0 => row 99
        wbViewListOfVariablesForSet.ActiveWorksheet.Range(0, 1, 99, 1).EntireRow.Hidden = False
        ' Row index 1048575 and column index 16383 are the last row and column of the grid. Hiding
        ' everything past row 100 and column B leaves only the two-column editing area.
        wbViewListOfVariablesForSet.ActiveWorksheet.Range(100, 1, 1048575, 1).EntireRow.Hidden = True
        wbViewListOfVariablesForSet.ActiveWorksheet.Range(0, 0, 0, 1).EntireColumn.Hidden = False
        wbViewListOfVariablesForSet.ActiveWorksheet.Range(0, 2, 0, 16383).EntireColumn.Hidden = True
        ' Column index 1 is the value column.
        wbViewListOfVariablesForSet.ActiveWorksheet.Range(0, 1, 0, 1).EntireColumn.ColumnWidth = 33

        ' Re-protected with the same empty password used to unprotect it above.
        wbViewListOfVariablesForSet.ActiveWorksheet.Protect("")
        TextBoxEditedVariablesForSet.Text = variablesForTheSet
        theSelectionStart = selStart
        theSelectionLenght = selLenght

        ' Both values must be non-negative to be used; otherwise the caret is placed after the
        ' last character with nothing selected.
        If theSelectionStart > -1 AndAlso theSelectionLenght > -1 Then
            TextBoxEditedVariablesForSet.SelectionStart = theSelectionStart
            TextBoxEditedVariablesForSet.SelectionLength = theSelectionLenght
        Else
            TextBoxEditedVariablesForSet.SelectionStart = TextBoxEditedVariablesForSet.Text.Length
            TextBoxEditedVariablesForSet.SelectionLength = 0
        End If
    End Sub
    Private Sub TextBoxFormulaWBSVariables_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxEditedVariablesForSet.KeyDown
        ' Every key cancels any pending re-parse. The decimal key and the Case Else branch restart
        ' the timer, so FillInWorkbook runs once typing has paused for 250 ms. The other handled
        ' keys leave it cancelled.
        Timer2.Enabled = False
        Select Case e.KeyCode
            ' for the french I put here the french Decimal Key from the region settings
            Case Keys.Decimal
                ' Inserts the program's decimal separator in place of the numpad character, and
                ' SuppressKeyPress stops the original character from being typed as well.
                TextBoxEditedVariablesForSet.SelectedText = QDAPI.Common.DecimalSeparator
                e.SuppressKeyPress = True
                e.Handled = True
                Timer2.Interval = 250
                Timer2.Enabled = True
            Case Keys.Escape
                ' Cancel the editing, do not change anything
                Me.Close()
            ' Moving focus to the sheet raises its GotFocus, which reloads the rows from
            ' variablesForTheSet once formloaded is set.
            Case Keys.Tab
                wbViewListOfVariablesForSet.Select()
            Case Keys.Enter
                ' Update the WBSVariables property in the WBS Form and then close the form
                variablesForTheSet = TextBoxEditedVariablesForSet.Text.Trim
                ' removeQEvalWhenOne splits variablesForTheSet, so the trimmed text has to be
                ' stored in it first.
                variablesForTheSet = removeQEvalWhenOne(variablesForTheSet)
                okPressed = True
                Me.Close()
            ' The bound RowCount - 1 treats the used range as starting at row 0, which holds
            ' because FillInWorkbook writes its rows from row 0.
            Case Keys.Down
                ' check we are not at the last row of the variables sheet before passing to the next row
                If wbViewListOfVariablesForSet.ActiveWorksheetWindowInfo.RangeSelection.Row <> wbViewListOfVariablesForSet.ActiveWorksheet.UsedRange.RowCount - 1 Then
                    wbViewListOfVariablesForSet.ActiveWorksheetWindowInfo.RangeSelection = wbViewListOfVariablesForSet.ActiveWorksheet.Range(wbViewListOfVariablesForSet.ActiveWorksheetWindowInfo.RangeSelection.Row + 1, wbViewListOfVariablesForSet.ActiveWorksheetWindowInfo.RangeSelection.Column)
                End If
                ' Reloads the sheet from the current string before focus moves to it.
                FillInWorkbook()
                wbViewListOfVariablesForSet.Select()
                e.Handled = True
            Case Keys.Up
                ' check we are not at the first row of the variables sheet before returning to the previous row
                If wbViewListOfVariablesForSet.ActiveWorksheetWindowInfo.RangeSelection.Row <> 0 Then
                    wbViewListOfVariablesForSet.ActiveWorksheetWindowInfo.RangeSelection = wbViewListOfVariablesForSet.ActiveWorksheet.Range(wbViewListOfVariablesForSet.ActiveWorksheetWindowInfo.RangeSelection.Row - 1, wbViewListOfVariablesForSet.ActiveWorksheetWindowInfo.RangeSelection.Column)
                End If
                FillInWorkbook()
                wbViewListOfVariablesForSet.Select()
                e.Handled = True
            ' Only an empty text box hands Right and Left over to the sheet; with text present
            ' these keys just move the caret.
            Case Keys.Right
                ' Check if we are in the final Textbox and we are passing to the second column of the variables sheet
                If TextBoxEditedVariablesForSet.Text = "" Then
                    ' Check if we are there and we are passing to the second column of the variables sheet
                    If wbViewListOfVariablesForSet.ActiveWorksheetWindowInfo.RangeSelection.Column = 0 Then
                        wbViewListOfVariablesForSet.ActiveWorksheetWindowInfo.RangeSelection = wbViewListOfVariablesForSet.ActiveWorksheet.Range(wbViewListOfVariablesForSet.ActiveWorksheetWindowInfo.RangeSelection.Row, wbViewListOfVariablesForSet.ActiveWorksheetWindowInfo.RangeSelection.Column + 1)
                    End If
                    FillInWorkbook()
                    wbViewListOfVariablesForSet.Select()
                    e.Handled = True
                End If
            Case Keys.Left
                ' Check if we are in the final Textbox and we are passing back to the first column of the variables sheet
                If TextBoxEditedVariablesForSet.Text = "" Then
                    ' Check if we are there and we are passing back to the first column of the variables sheet
                    If wbViewListOfVariablesForSet.ActiveWorksheetWindowInfo.RangeSelection.Column = 1 Then
                        wbViewListOfVariablesForSet.ActiveWorksheetWindowInfo.RangeSelection = wbViewListOfVariablesForSet.ActiveWorksheet.Range(wbViewListOfVariablesForSet.ActiveWorksheetWindowInfo.RangeSelection.Row, wbViewListOfVariablesForSet.ActiveWorksheetWindowInfo.RangeSelection.Column - 1)
                    End If
                    FillInWorkbook()
                    wbViewListOfVariablesForSet.Select()
                    e.Handled = True
                End If
            Case Else
                Timer2.Interval = 250
                Timer2.Enabled = True
        End Select

    End Sub
    Private Sub PanelWBSVariables_KeyDown(sender As Object, e As KeyEventArgs) Handles PanelWBSVariables.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                ' Cancel the editing, do not change anything
                Me.Close()
        End Select

    End Sub
    ''' <summary>
    ''' Keys pressed while the sheet has focus.
    ''' </summary>
    Private Sub wbViewWBSVariables_KeyDown(sender As Object, e As KeyEventArgs) Handles wbViewListOfVariablesForSet.KeyDown
        Select Case e.KeyCode

            Case Keys.Tab
                ' Focusing the text box raises its GotFocus, which rebuilds the string from the
                ' sheet rows.
                TextBoxEditedVariablesForSet.Select()

            Case Keys.Enter
                ' Update the WBSVariables property in the WBS Form and then close the form
                variablesForTheSet = TextBoxEditedVariablesForSet.Text.Trim
                variablesForTheSet = removeQEvalWhenOne(variablesForTheSet)
                okPressed = True
                Me.Close()
            Case Keys.Escape
                Me.Close()
        End Select
    End Sub
    Private Sub frmFormulaLocalVariables_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Setting the text, caret and focus waits until Timer1 ticks after Load, not inside Load
        ' itself.
        Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' Rebuilds the sheet from variablesForTheSet and returns the number of rows written. The
    ''' string is split on ';' and then on '='. Only pieces with exactly two parts and a non-blank
    ''' key become rows. For example, "a=2;b=x;c;d=1=2" gives the rows a|2 and b|"x", and skips "c"
    ''' and "d=1=2".
    ''' </summary>
    Private Function FillInWorkbook() As Integer
        ' Fill the variables list every time a new value is selected
        Dim numberOfRowsFilled As Integer = 0
        ' delete all content
        If Not IsNothing(wbViewListOfVariablesForSet.ActiveWorksheet.UsedRange) Then
            ' Clears values only, so the formatting and unlocked state set in the constructor stay
            ' in place.
            wbViewListOfVariablesForSet.ActiveWorksheet.UsedRange.ClearContents()
        End If
        ' populate the cells
        Dim hasQEval As Boolean = False
        ' before processing the variables ( if any ) check if QEval is already there. If not the data must be inserted
        Dim VariablesForTheSetToBeProcessed As String = variablesForTheSet

        Dim stringArray() As String = Split(variablesForTheSet, ";")
        ' Fill in the entries in the WBSVariablesWorkbook changing the format from
        ' var1=num1;var2=num2 to var1 | num1 in first row, var2 | num2 in 2nd row ...
        For i = 0 To stringArray.Length - 1
            Dim keyAndDescrition() As String = Split(stringArray(i), "=")
            If keyAndDescrition.Length = 2 Then
                Dim newKey As String = keyAndDescrition(0).Trim
                Dim newValue As String = keyAndDescrition(1).Trim
                If Not newKey = "" Then
                    ' The QEval check ignores case, so "qeval" also counts as present.
                    If newKey.ToUpper = "QEVAL" Then hasQEval = True
                    wbViewListOfVariablesForSet.ActiveWorksheet.Cells(numberOfRowsFilled, 0).Value = newKey
                    ' Add quotes to the value if it is not numeric
                    If Not IsNumeric(newValue) Then
                        ' Any existing quotes are removed before wrapping, so "x" and x both end
                        ' up as exactly one quoted "x".
                        newValue = newValue.Replace(Chr(34), "")
                        newValue = Chr(34) & newValue & Chr(34)
                    End If
                    wbViewListOfVariablesForSet.ActiveWorksheet.Cells(numberOfRowsFilled, 1).Value = newValue
                    numberOfRowsFilled += 1
                End If
            End If
        Next i
        ' The added QEval row counts toward the return value, which the constructor uses to size
        ' the form.
        If Not hasQEval And _mustHandleEvaluatedQuantity Then
            wbViewListOfVariablesForSet.ActiveWorksheet.Cells(numberOfRowsFilled, 0).Value = "QEval"
            wbViewListOfVariablesForSet.ActiveWorksheet.Cells(numberOfRowsFilled, 1).Value = 1
            numberOfRowsFilled += 1
        End If
        Return numberOfRowsFilled
    End Function

    ''' <summary>
    ''' Turns the sheet rows back into a string and stores it in variablesForTheSet. Rows with a
    ''' blank key are skipped, and quotes are removed from keys. A value is kept if it is numeric or
    ''' already quoted. Otherwise a QEval row falls back to 1 and any other row falls back to 0. For
    ''' example, the rows a|2, b|x and QEval|y give "a=2;b=0;QEval=1".
    ''' </summary>
    Private Sub BuildStringFromList()
        Dim newString As String = ""
        Dim hasQEval = False
        If Not IsNothing(wbViewListOfVariablesForSet.ActiveWorksheet.UsedRange) Then
            For i = 0 To wbViewListOfVariablesForSet.ActiveWorksheet.UsedRange.RowCount - 1
                Dim qevalFound = False
                Dim newKey = wbViewListOfVariablesForSet.ActiveWorksheet.Cells(i, 0).Text.Trim
                newKey = newKey.Replace(Chr(34), "")
                If Not newKey = "" Then
                    ' Once matched, the QEval key is always written out with that exact spelling,
                    ' whatever case it was typed in.
                    If newKey.ToUpper.Trim = "QEVAL" Then
                        hasQEval = True
                        qevalFound = True
                    End If
                    Dim newValue = wbViewListOfVariablesForSet.ActiveWorksheet.Cells(i, 1).Text.Trim
                    Dim newValueIsOK As Boolean = False
                    If IsNumeric(newValue) Then
                        newValueIsOK = True
                    ElseIf (newValue.StartsWith(Chr(34)) AndAlso newValue.EndsWith(Chr(34))) Then
                        newValueIsOK = True
                    End If
                    If qevalFound Then
                        If newValueIsOK Then
                            ' A quoted QEval value passes the check above but is still replaced by
                            ' 1, because only a numeric QEval value is kept.
                            If IsNumeric(newValue) Then
                                newString &= ";QEval=" & newValue
                            Else
                                newString &= ";QEval=" & "1"
                            End If
                        Else
                            newString &= ";QEval=" & "1"
                        End If
                    Else
                        If newValueIsOK Then
                            newString &= ";" & newKey & "=" & newValue
                        Else
                            newString &= ";" & newKey & "=" & "0"
                        End If

                    End If
                End If
            Next i
            ' Drops the leading ';' that every entry adds; the padding space is removed by the
            ' final Trim.
            If newString.StartsWith(";") Then
                newString = (newString & " ").Substring(1).ToString()
            End If
        End If
        ' A missing QEval is put at the front of the string, not at the end.
        If Not hasQEval And _mustHandleEvaluatedQuantity Then
            If newString.Trim = "" Then
                newString = "QEval=1"
            Else
                newString = "QEval=1" & ";" & newString.Trim
            End If
        End If
        variablesForTheSet = newString.Trim
    End Sub
    ''' <summary>
    ''' Prepares the text box string to be returned. A QEval entry whose value is exactly "1" is
    ''' dropped, any other QEval entry is moved to the front, and non-numeric values are quoted
    ''' again. For example, "a=2;QEval=3" becomes "QEval=3;a=2", and "QEval=1;a=x" becomes
    ''' "a=\"x\"".
    ''' </summary>
    Private Function removeQEvalWhenOne(ByVal passedString As String) As String
        Dim newString As String = ""
        Dim qevalVariable As String = ""
        ' before processing the variables ( if any ) Remove QEval={1}
        ' Non numeric values are quoted
        Dim stringArray() As String = Split(variablesForTheSet, ";")
        For i = 0 To stringArray.Length - 1
            Dim keyAndValue() As String = Split(stringArray(i), "=")
            If keyAndValue.Length = 2 Then
                Dim newKey As String = keyAndValue(0).Trim
                Dim newValue As String = keyAndValue(1).Trim
                If Not newKey = "" Then
                    ' Add quotes to the value if it is not numeric
                    If Not IsNumeric(newValue) Then
                        newValue = newValue.Replace(Chr(34), "")
                        newValue = Chr(34) & newValue & Chr(34)
                    End If
                    ' The test is on the exact text "1", so values such as "1.0" or "01" are kept.
                    If newKey.ToUpper.Trim = "QEVAL" AndAlso newValue = "1" Then
                        'nothing
                    Else
                        If newKey.ToUpper.Trim = "QEVAL" Then
                            ' The key keeps the case it was typed in, and if QEval appears more
                            ' than once, only the last entry is kept.
                            qevalVariable = newKey & "=" & newValue
                        Else
                            newString &= ";" & newKey & "=" & newValue
                        End If
                    End If

                End If
            End If
        Next i
        ' With no other entries, the result is just the QEval entry, or an empty string if there
        ' is none.
        If Not newString.Trim = "" Then
            newString = qevalVariable & newString
        Else
            newString = qevalVariable
        End If
        If newString.StartsWith(";") Then
            newString = (newString & " ").Substring(1).ToString()
        End If
        Return newString
    End Function


    ''' <summary>
    ''' Runs once: the timer turns itself off on its first tick.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        TextBoxEditedVariablesForSet.Text = variablesForTheSet
        ' Set cursor position
        If theSelectionStart > -1 AndAlso theSelectionLenght > -1 Then
            TextBoxEditedVariablesForSet.SelectionStart = theSelectionStart
            TextBoxEditedVariablesForSet.SelectionLength = theSelectionLenght
        Else
            TextBoxEditedVariablesForSet.SelectionStart = TextBoxEditedVariablesForSet.Text.Length
            TextBoxEditedVariablesForSet.SelectionLength = 0
        End If
        ' formloaded is set only after this Select, so the focus it gives the text box does not
        ' rebuild the string from the sheet.
        TextBoxEditedVariablesForSet.Select()
        formloaded = True
    End Sub
    Private Sub wbViewWBSVariables_ShowError(sender As Object, e As SpreadsheetGear.Windows.Forms.ShowErrorEventArgs) Handles wbViewListOfVariablesForSet.ShowError
        ' Marking the error as handled stops the sheet control from showing its own error message.
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Each time the sheet gains focus it is refilled from the string, so edits typed in the text
    ''' box show up as rows.
    ''' </summary>
    Private Sub wbViewListOfVariablesForSet_GotFocus(sender As Object, e As EventArgs) Handles wbViewListOfVariablesForSet.GotFocus
        If formloaded Then
            FillInWorkbook()
        End If

    End Sub

    ''' <summary>
    ''' Each time the text box gains focus, the string is rebuilt from the sheet, shown in the text
    ''' box, and the caret moves to the end, replacing whatever text was there.
    ''' </summary>
    Private Sub TextBoxEditedVariablesForSet_GotFocus(sender As Object, e As EventArgs) Handles TextBoxEditedVariablesForSet.GotFocus
        If formloaded Then
            BuildStringFromList()
            TextBoxEditedVariablesForSet.Text = variablesForTheSet
            TextBoxEditedVariablesForSet.SelectionStart = TextBoxEditedVariablesForSet.Text.Length
            TextBoxEditedVariablesForSet.SelectionLength = 0
            TextBoxEditedVariablesForSet.Select()
        End If
    End Sub
    ''' <summary>
    ''' Re-parses the typed text into the sheet once typing has paused; it is started by the text
    ''' box KeyDown handler.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        variablesForTheSet = TextBoxEditedVariablesForSet.Text.Trim
        FillInWorkbook()
    End Sub
    ''' <summary>
    ''' The rebuild is deferred to Timer3 so it runs after the sheet has finished ending the edit.
    ''' </summary>
    Private Sub wbViewListOfVariablesForSet_CellEndEdit(sender As Object, e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs) Handles wbViewListOfVariablesForSet.CellEndEdit
        If formloaded Then
            Timer3.Enabled = True
        End If
    End Sub

    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False
        ' Rebuilding also adds a QEval entry when needed, so the text box can show an entry the
        ' user never typed.
        BuildStringFromList()
        TextBoxEditedVariablesForSet.Text = variablesForTheSet
    End Sub
End Class
