' Shows a small formula editor: a text box for the formula above a read-only SpreadsheetGear grid
' that lists the SET, WBS and global variables the formula may use, one row each with name, value
' and kind. The constructor gets the variable collections, fills the grid through FillInWorkbook
' and sizes the form from the row count. Before showing, the caller may set FormulaWBSVariables
' and the selection fields, which Timer1 copies into the text box after Load. Choosing a row by
' Enter, click or double-click inserts "[name]" at the caret, the last two through the one-shot
' Timer2. Pressing Enter in the text box cleans and checks the formula, stores it in
' FormulaWBSVariables, sets okPressed and closes the form.
Imports System.Windows.Forms
Imports SpreadsheetGear

Public Class frmFormulaWBSVariables
    ''' <summary>
    ''' Holds the starting formula that Timer1_Tick puts into the text box and, after an Enter
    ''' confirmation, the trimmed formula the user accepted.
    ''' </summary>
    Public FormulaWBSVariables As String = ""
    Public textSelectionStart As Integer = -1 ' used to remember cursor position (start of selected text)
    Public textSelectionLength As Integer = -1 ' used to remember cursor length (may be 0, in which case, start pos has just the cursor position)
    ''' <summary>
    ''' Set only by the Enter path in the text box; closing by Escape leaves it False.
    ''' </summary>
    Public okPressed As Boolean = False
    Private _WBSVars As Dictionary(Of String, QDAPI.Estimate.WBSVarInfo)
    Private _SETVars As List(Of String)
    Private _gLVs As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo)
    ''' <summary>
    ''' When True, FillInWorkbook makes sure a QEVAL variable exists among the SET variables and
    ''' lists it first.
    ''' </summary>
    Private _MustHandleEvaluatedQuantity As Boolean = False

    Public Sub New(wBSVars As Dictionary(Of String, QDAPI.Estimate.WBSVarInfo), _
                   sETVars As List(Of String), gLVs As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo), _
                   MustHandleEvaluatedQuantity As Boolean)

        ' Dieser Aufruf ist für Designer erforderlich.
        InitializeComponent()

        ' Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen.
        Me.MinimumSize = New Size(200, 5)
        ' The collections are kept and only read, by FillInWorkbook during this constructor.
        _WBSVars = wBSVars
        _SETVars = sETVars
        _gLVs = gLVs
        _MustHandleEvaluatedQuantity = MustHandleEvaluatedQuantity
        Me.wbViewWBSVariables.ActiveWorkbookSet.BackgroundCalculation = False
        ' Neue dynamische Formel in Hoehe anpassen
        Dim WBSVariablesStdHeight As Integer = 100 + Me.TextBoxFormulaWBSVariables.Height + 5
        Dim newHeight As Integer = 0
        ' The sheet stays unprotected while FillInWorkbook writes cells and formats, and is
        ' protected again only after the unused rows are hidden.
        Me.wbViewWBSVariables.ActiveWorksheet.Unprotect("")
        Dim NumItems As Integer = FillInWorkbook()
        If NumItems > 0 Then
            ' Each row takes 20 pixels; 3 rows give 65+h, while 5 or more rows reach the 105+h
            ' cap, so from then on the height stays fixed and the grid scrolls.
            newHeight = NumItems * 20 + Me.TextBoxFormulaWBSVariables.Height + 5
            If newHeight < WBSVariablesStdHeight Then
                Me.Height = newHeight
            Else
                Me.Height = WBSVariablesStdHeight
            End If
            ' More than five rows shows the vertical scroll bar, and the form is 455 wide instead
            ' of 437.
            If NumItems > 5 Then
                Me.wbViewWBSVariables.ActiveWorkbookWindowInfo.DisplayVerticalScrollBar = True
                Me.Width = 455
            Else
                Me.wbViewWBSVariables.ActiveWorkbookWindowInfo.DisplayVerticalScrollBar = False
                Me.Width = 437
            End If
            Me.wbViewWBSVariables.Visible = True
        Else
            ' With nothing to list, the grid is hidden and the text box alone fills the form.
            Me.wbViewWBSVariables.Dock = DockStyle.None
            Me.wbViewWBSVariables.Visible = False
            Me.TextBoxFormulaWBSVariables.Dock = DockStyle.Fill
            Me.TextBoxFormulaWBSVariables.Top = 0
            Me.Width = 345
            Me.Height = Me.TextBoxFormulaWBSVariables.Height + 2
        End If

        If NumItems > 0 Then
            ' Rows from index NumItems through row 1048575 are hidden, so only the filled rows
            ' show below the list.
            Me.wbViewWBSVariables.ActiveWorksheet.Range(NumItems, 0, 1048575, 0).EntireRow.Hidden = True
        End If
        Me.wbViewWBSVariables.ActiveWorksheet.Protect("")
    End Sub

    Private Sub TextBoxFormulaWBSVariables_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBoxFormulaWBSVariables.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter ' So we can press Enter instead of clicking OK
                ' Spaces are removed everywhere, not only at the ends, and any run of leading
                ' equals signs is stripped; " = =[A] * 2" becomes "[A]*2", and this cleaned text
                ' is written back into the box.
                Dim currFormula As String = Me.TextBoxFormulaWBSVariables.Text.Replace(" ", "")
                Dim isBad As Boolean = False

                ' Formel nur dann pruefen, wenn man mit "Enter" bestätigt.
                ' Wenn Mausklick auf "OK" -> nicht pruefen (!!!)

                While currFormula.StartsWith("=")
                    currFormula = currFormula.Substring(1)
                End While
                Me.TextBoxFormulaWBSVariables.Text = currFormula

                ' An empty bracket pair or two references with nothing between them are rejected;
                ' the message appears, focus returns to the text box and the form stays open.
                If currFormula.Contains("][") Or currFormula.Contains("[]") Or isBad Then
                    MdlCommonIXDAZA.MsgBox(My.Resources.Resources.BoQ_Msg_InvalidFormula, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                    Me.TextBoxFormulaWBSVariables.Select()
                    Exit Sub
                End If
                ' The results are left in the public fields for the code that opened the form.
                Me.FormulaWBSVariables = Me.TextBoxFormulaWBSVariables.Text.Trim()
                okPressed = True
                Me.Close()
            Case Keys.Down
                ' The selection moves one row down unless it is already on the last used row
                ' (UsedRange.RowCount - 1); focus then goes to the grid, and Handled keeps the
                ' text box from acting on the arrow.
                If Me.wbViewWBSVariables.ActiveWorksheetWindowInfo.RangeSelection.Row <> Me.wbViewWBSVariables.ActiveWorksheet.UsedRange.RowCount - 1 Then
                    Me.wbViewWBSVariables.ActiveWorksheetWindowInfo.RangeSelection = Me.wbViewWBSVariables.ActiveWorksheet.Range(Me.wbViewWBSVariables.ActiveWorksheetWindowInfo.RangeSelection.Row + 1, Me.wbViewWBSVariables.ActiveWorksheetWindowInfo.RangeSelection.Column)
                End If
                Me.wbViewWBSVariables.Select()
                e.Handled = True
            Case Keys.Up
                ' Same as Down, but the selection stops at row 0.
                If Me.wbViewWBSVariables.ActiveWorksheetWindowInfo.RangeSelection.Row <> 0 Then
                    Me.wbViewWBSVariables.ActiveWorksheetWindowInfo.RangeSelection = Me.wbViewWBSVariables.ActiveWorksheet.Range(Me.wbViewWBSVariables.ActiveWorksheetWindowInfo.RangeSelection.Row - 1, Me.wbViewWBSVariables.ActiveWorksheetWindowInfo.RangeSelection.Column)
                End If
                Me.wbViewWBSVariables.Select()
                e.Handled = True
            Case Keys.Decimal ' Attention: Keys.Decimal key is NOT Keys.Comma!!!
                ' The numpad decimal key replaces the selection with the application's decimal
                ' separator, whatever the keyboard layout would type; SuppressKeyPress keeps the
                ' original character from being entered as well.
                Me.TextBoxFormulaWBSVariables.SelectedText = QDAPI.Common.DecimalSeparator
                e.SuppressKeyPress = True
                e.Handled = True
            ' Closes without storing the text, so okPressed stays False.
            Case Keys.Escape ' just close the form
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Escape on the panel closes the form without setting okPressed.
    ''' </summary>
    Private Sub PanelWBSVariables_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles PanelWBSVariables.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()
        End Select
    End Sub

    Private Sub wbViewWBSVariables_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles wbViewWBSVariables.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter on a grid row inserts that row's column-0 name in brackets at the caret,
                ' replacing any selected text, then hands focus back to the text box.
                Dim textToSend As String = Me.wbViewWBSVariables.ActiveWorksheet.Cells(Me.wbViewWBSVariables.ActiveWorksheetWindowInfo.RangeSelection.Row, 0).Text
                Me.TextBoxFormulaWBSVariables.SelectedText = "[" & textToSend & "]"
                Me.TextBoxFormulaWBSVariables.Select()
            Case Keys.Tab
                Me.TextBoxFormulaWBSVariables.Select()
            Case Keys.Escape
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Only starts Timer1, so the formula and caret are set in the text box after Load returns.
    ''' </summary>
    Private Sub frmFormulaLocalVariables_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes one row per variable, with the name in column 0, the value in column 1 and a kind
    ''' label in column 2, in three groups: SET, then WBS, then global. A name already listed is not
    ''' repeated in a later group, so SET wins over WBS and WBS over global. Each group gets its own
    ''' fill colour, and the return value is the number of rows written.
    ''' </summary>
    Private Function FillInWorkbook() As Integer
        ' Neues Formel-Hilfe-Konzept: Alle Verwendbaren Bauteile (Teilprojekte, Positionen, GLV - mit Nettomengen), SET-Parameter und LV-Parameter
        Dim i As Integer = 0
        Dim LastOfLocVars As Integer = -1
        Dim LastOfWBSVars As Integer = -1
        Dim LastOfGLVs As Integer = -1
        ' CollVars maps an upper-cased name to its display spelling (empty for WBS names) and
        ' serves as the set of names already listed; CollValues maps the same key to the raw value
        ' text.
        Dim CollVars As New Dictionary(Of String, String)
        Dim CollValues As New Dictionary(Of String, String)

        ' Fill LOCAL variables
        If _SETVars.Count > 0 Then
            Dim dummySets As New List(Of String)(_SETVars) ' copy!
            Dim j As Integer
            ' Reversing the copy puts the last SET string first; since the first occurrence of a
            ' name is kept and later ones are skipped, the value from the last SET string wins.
            dummySets.Reverse() ' Letzte SET-Variable am Anfang!!!
            For Each sv As String In dummySets
                If Me._MustHandleEvaluatedQuantity = True Then
                    ' A SET string without a QEval assignment gets QEval=1 prepended, so with this
                    ' flag QEVAL here takes the value written in the last SET string, or 1.
                    If sv.Replace(" ", "").ToUpper.Contains("QEVAL=") = False Then
                        sv = "QEval=1;" & sv
                    End If
                End If
                ' For "A=1;B = 2" the split gives "A=1", "B = 2" and a trailing empty part; the
                ' empty part has no "=" and is skipped, as is any part starting with "=", since
                ' eqPos must be above 0.
                Dim nextSET() As String = Split(sv & ";", ";", , CompareMethod.Binary) ' each SET Element (separated by ";" may contain SEVERAL variables!!!
                ' Hier wird schon obene die letzte ";" angegeben (sv &)
                For j = 0 To nextSET.Length - 1
                    Dim eqPos As Integer = nextSET(j).IndexOf("=")
                    If eqPos > 0 Then
                        ' The upper-cased name is the key, so names differing only in case count
                        ' as one; the first spelling seen is kept for display.
                        Dim nextVar As String = nextSET(j).Substring(0, eqPos).Trim.ToUpper()
                        Dim nextVarCase As String = nextSET(j).Substring(0, eqPos).Trim()
                        Dim nextValue As String = nextSET(j).Substring(eqPos + 1).Trim()
                        If nextVar = "" Then Continue For
                        If Not CollVars.ContainsKey(nextVar) Then
                            CollVars.Add(nextVar, nextVarCase)
                            CollValues.Add(nextVar, nextValue)
                        End If
                    End If
                Next
            Next
            ' new method for sorting dictionary according to Value, not Key !!!
            Dim CollValuesSorted = From entry In CollValues Order By entry.Value
            Dim CollSorted As Dictionary(Of String, String) = CollValuesSorted.ToDictionary(Of String, String)(Function(pair) pair.Key, Function(pair) pair.Value)
            ' VALUE sorting by class
            Dim startSET As Integer = 0
            ' Special: QEvalValue
            If Me._MustHandleEvaluatedQuantity = True AndAlso CollSorted.ContainsKey("QEVAL") Then
                Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 0).Value = CollVars("QEVAL")
                ' A value containing a double quote is shown as text: the quotes are removed and a
                ' leading apostrophe keeps the grid from reading it as a number.
                If CollSorted("QEVAL").Contains("""") Then
                    Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 1).Value = "'" & (CollSorted("QEVAL")).ToString.Replace("""", "")
                    Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 2).Value = My.Resources.Resources.Set_JustSet
                Else
                    ' Otherwise "." is replaced by the application's decimal separator before
                    ' CDbl; text that still does not convert is shown as 1.0E+70 instead of
                    ' stopping the fill.
                    Dim valueText As String = CollSorted("QEVAL").Replace(".", QDAPI.Common.DecimalSeparator)
                    Dim numericValue As Double
                    Try
                        numericValue = CDbl(valueText)
                    Catch ex As Exception
                        numericValue = 1.0E+70
                    End Try
                    Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 1).Value = numericValue
                    Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 2).Value = My.Resources.Resources.Set_JustSet
                End If
                i += 1
                Me.wbViewWBSVariables.ActiveWorksheet.Range(0, 0, 1, 2).Interior.Color = Colors.Gold
                startSET = 1
            End If
            Dim atLeastOneVariableOfType_SET As Boolean = False
            For Each pair As KeyValuePair(Of String, String) In CollSorted
                ' Skipped because the QEVAL row was already written above.
                If pair.Key = "QEVAL" AndAlso Me._MustHandleEvaluatedQuantity = True Then Continue For ' DUPLICATE: already in there (added above)
                Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 0).Value = CollVars(pair.Key)
                If pair.Value.Contains("""") Then
                    Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 1).Value = "'" & (pair.Value).ToString.Replace("""", "")
                    Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 2).Value = My.Resources.Resources.Set_JustSet
                Else
                    Dim valueText As String = pair.Value.Replace(".", QDAPI.Common.DecimalSeparator)
                    Dim numericValue As Double
                    Try
                        numericValue = CDbl(valueText)
                    Catch ex As Exception
                        numericValue = 1.0E+70
                    End Try

                    Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 1).Value = numericValue
                    Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 2).Value = My.Resources.Resources.Set_JustSet
                End If
                i += 1
                atLeastOneVariableOfType_SET = True
            Next
            ' Next row indicates END of LOCAL vars
            LastOfLocVars = i - 1  ' starts with 0
            If atLeastOneVariableOfType_SET Then
                Me.wbViewWBSVariables.ActiveWorksheet.Range(startSET, 0, LastOfLocVars, 2).Interior.Color = Colors.LightYellow
            End If
        End If

        ' Fill WORK BREAKDOWN variables here
        If _WBSVars.Count > 0 Then ' any WXV
            Dim atLeastOneVariableOfType_WBS As Boolean = False
            Dim sortedKeys As List(Of String)
            sortedKeys = _WBSVars.Keys.ToList()
            sortedKeys.Sort()
            For Each key As String In sortedKeys
                Dim varInfo As QDAPI.Estimate.WBSVarInfo = _WBSVars(key)
                ' Appending four spaces before Substring(4) drops the first four characters
                ' without throwing on shorter names; "WXV#Length" becomes "Length".
                Dim keyWithoutSpaces As String = (varInfo.VarName & "    ").Substring(4).Trim() ' to remove "WXV#" and "GXV#"
                If Not CollVars.ContainsKey(keyWithoutSpaces.ToUpper) Then
                    Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 0).Value = keyWithoutSpaces
                    Select Case varInfo.VarType
                        Case QDAPI.Estimate.EGlobalVarType.String
                            ' Numeric-looking text values get a leading apostrophe so the grid
                            ' keeps them as text instead of turning them into numbers.
                            If IsNumeric(varInfo.Value) Then
                                Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 1).Value = "'" & (varInfo.Value).ToString()
                            Else
                                Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 1).Value = (varInfo.Value).ToString()
                            End If
                            Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 2).Value = My.Resources.Resources.WBS_JustWBS
                        Case QDAPI.Estimate.EGlobalVarType.Double
                            Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 1).Value = CDbl(varInfo.Value)
                            Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 2).Value = My.Resources.Resources.WBS_JustWBS
                        Case QDAPI.Estimate.EGlobalVarType.Date
                            ' Dates are stored as OLE Automation serial numbers and given a
                            ' date-time number format so the grid shows them as dates.
                            Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 1).Value = CDate(varInfo.Value).ToOADate ' in OADate => will be recognized by Excel as DATE!!!
                            Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 1).NumberFormat = QDAPI.CommonFunctions.GetDefaultDateTimeFormat
                            Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 2).Value = My.Resources.Resources.WBS_JustWBS
                    End Select
                    ' Recording the WBS name here keeps a global variable with the same name from
                    ' being listed too.
                    CollVars.Add(keyWithoutSpaces.ToUpper, "")
                    i += 1
                    atLeastOneVariableOfType_WBS = True
                End If
            Next
            LastOfWBSVars = i - 1 ' starts with 0
            If atLeastOneVariableOfType_WBS Then
                ' The tint starts right after the SET rows; with no SET rows LastOfLocVars is -1,
                ' so it starts at row 0.
                Me.wbViewWBSVariables.ActiveWorksheet.Range(LastOfLocVars + 1, 0, LastOfWBSVars, 2).Interior.Color = Colors.LightCyan
            End If

        End If
        ' Fill GLOBAL variables here
        If _gLVs.Count > 0 Then ' any GLV
            Dim atLeastOneVariableOfType_GLV As Boolean = False
            Dim sortedKeys As List(Of String)
            sortedKeys = _gLVs.Keys.ToList()
            sortedKeys.Sort()
            For Each key As String In sortedKeys
                ' Global names come from the dictionary key, not from a VarName field, and lose
                ' their first four characters the same way.
                Dim keyWithoutSpaces As String = (key & "    ").Substring(4).Trim() ' to remove "GXV#"
                If Not CollVars.ContainsKey(keyWithoutSpaces.ToUpper) Then
                    Dim varInfo As QDAPI.Estimate.GlobalVarInfo = _gLVs(key)
                    Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 0).Value = keyWithoutSpaces
                    Select Case varInfo.VarType
                        Case QDAPI.Estimate.EGlobalVarType.String
                            If IsNumeric(varInfo.Value) Then
                                Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 1).Value = "'" & (varInfo.Value).ToString()
                            Else
                                Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 1).Value = (varInfo.Value).ToString()
                            End If
                            Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 2).Value = My.Resources.Resources.GLV_JustGLV
                        Case QDAPI.Estimate.EGlobalVarType.Double
                            Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 1).Value = CDbl(varInfo.Value)
                            Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 2).Value = My.Resources.Resources.GLV_JustGLV
                        ' Any type other than String or Double is treated as a date here.
                        Case Else
                            Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 1).Value = CDate(varInfo.Value).ToOADate ' in OADate => will be recognized by Excel as DATE!!!
                            Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 1).NumberFormat = QDAPI.CommonFunctions.GetDefaultDateTimeFormat
                            Me.wbViewWBSVariables.ActiveWorksheet.Cells(i, 2).Value = My.Resources.Resources.GLV_JustGLV
                    End Select
                    i += 1
                    atLeastOneVariableOfType_GLV = True
                End If
            Next
            LastOfGLVs = i - 1 ' starts with 0
            If atLeastOneVariableOfType_GLV Then
                ' Math.Max is needed because LastOfWBSVars stays -1 when there were no WBS
                ' variables; with SET rows 0 to 2 and no WBS section, the blue tint starts at row
                ' 3.
                Me.wbViewWBSVariables.ActiveWorksheet.Range(Math.Max(LastOfLocVars, LastOfWBSVars) + 1, 0, LastOfGLVs, 2).Interior.Color = Colors.LightSkyBlue
            End If
        End If
        With Me.wbViewWBSVariables.ActiveWorksheet
            ' Every cell is locked, so the list cannot be edited once the constructor protects the
            ' sheet; light grey lines are applied across the used range.
            .Range.Locked = True
            .UsedRange.Borders(6).LineStyle = 3
            .UsedRange.Borders(6).Color = Colors.LightGray
            .UsedRange.Borders(7).LineStyle = 3
            .UsedRange.Borders(7).Color = Colors.LightGray
        End With
        ' i is both the next free row and the number of rows written, which the constructor uses
        ' for sizing and for hiding the rows below.
        Return i
    End Function

    ''' <summary>
    ''' One-shot: it disables itself, loads FormulaWBSVariables into the box and restores the
    ''' caller's selection only when both selection fields are 0 or more; otherwise the caret goes
    ''' to the end of the text. Start 4 with length 0 puts the caret after the fourth character.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        Me.TextBoxFormulaWBSVariables.Text = Me.FormulaWBSVariables
        If textSelectionStart > -1 And textSelectionLength > -1 Then ' We want to reset the cursor position (start and length) to our desires, options
            Me.TextBoxFormulaWBSVariables.SelectionStart = textSelectionStart
            Me.TextBoxFormulaWBSVariables.SelectionLength = textSelectionLength
        Else
            Me.TextBoxFormulaWBSVariables.SelectionStart = Me.TextBoxFormulaWBSVariables.Text.Length
            Me.TextBoxFormulaWBSVariables.SelectionLength = 0
        End If
        Me.TextBoxFormulaWBSVariables.Select()
    End Sub

    ''' <summary>
    ''' A click does not insert directly; it turns on Timer2 and returns focus to the text box, so
    ''' the insertion runs on the timer tick using the cell that is active then.
    ''' </summary>
    Private Sub wbViewWBSVariables_Click(sender As System.Object, e As System.EventArgs) Handles wbViewWBSVariables.Click ' Insert local var when clicked
        If Me.wbViewWBSVariables.ActiveCell.Row >= 0 Then
            Timer2.Enabled = True
        End If
        Me.TextBoxFormulaWBSVariables.Select()
    End Sub

    ''' <summary>
    ''' One-shot like Timer1; inserts "[name]" from column 0 of the active cell's row at the caret,
    ''' and only while the grid is visible.
    ''' </summary>
    Private Sub Timer2_Tick(sender As System.Object, e As System.EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        If Me.wbViewWBSVariables.Visible = True Then
            Dim textToSend As String = Me.wbViewWBSVariables.ActiveWorksheet.Cells(Me.wbViewWBSVariables.ActiveCell.Row, 0).Text
            Me.TextBoxFormulaWBSVariables.SelectedText = "[" & textToSend & "]"
        End If
    End Sub

    ''' <summary>
    ''' Marking the event handled keeps the view from showing its own error message.
    ''' </summary>
    Private Sub wbViewWBSVariables_ShowError(sender As System.Object, e As SpreadsheetGear.Windows.Forms.ShowErrorEventArgs) Handles wbViewWBSVariables.ShowError
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Same as a click: turns on Timer2 and returns focus to the text box.
    ''' </summary>
    Private Sub wbViewWBSVariables_DoubleClick(sender As System.Object, e As System.EventArgs) Handles wbViewWBSVariables.DoubleClick
        If Me.wbViewWBSVariables.ActiveCell.Row >= 0 Then
            Timer2.Enabled = True
        End If
        Me.TextBoxFormulaWBSVariables.Select()
    End Sub

    ''' <summary>
    ''' Widens every selection to columns 0 to 2 of the selection's row, so a row is highlighted as
    ''' a whole and the Enter handler reads the name from that same row.
    ''' </summary>
    Private Sub wbViewWBSVariables_RangeSelectionChanged(sender As System.Object, e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles wbViewWBSVariables.RangeSelectionChanged
        Me.wbViewWBSVariables.ActiveWorksheetWindowInfo.RangeSelection = Me.wbViewWBSVariables.ActiveWorksheet.Range(Me.wbViewWBSVariables.ActiveWorksheetWindowInfo.RangeSelection.Row, 0, Me.wbViewWBSVariables.ActiveWorksheetWindowInfo.RangeSelection.Row, 2)
    End Sub
End Class
