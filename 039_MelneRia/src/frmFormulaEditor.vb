' Lets the user edit a formula by inserting bracketed field keys from a searchable, sortable list.
' In conditional-format mode it edits a list of up to ten rules, each pairing a formula with a
' cell format and an optional filter. The caller sets AvailableFieldNames and Formula before
' showing the form, then reads Formula after an OK result. In conditional mode the Formula setter
' parses a delimited string into rules, cmbRule switches between them (its last item adds a rule),
' and btnOK writes them back in the same format. Cell B2 of the embedded worksheet previews the
' selected rule's format, and the window size is kept in the shared settings between openings.
Imports QDAPI
Imports MelneRia.FormatCells
Imports LorsaTro.Common

Public Class frmFormulaEditor
    Dim VarColsMinutes As SortedList(Of String, ColumnDefiner)
    Dim Settings As QDVSettingsModule
    ''' <summary>
    ''' Index in ListView1 where the next search starts; F3 advances it and TxbSearch_TextChanged
    ''' stores the last match here.
    ''' </summary>
    Dim NextResearch As Integer = 0
    Private wsheet As SpreadsheetGear.IWorksheet
    Private Values As SpreadsheetGear.Advanced.Cells.IValues
    ''' <summary>
    ''' The rule at this index is the one txtFormula, the filter checkboxes and the B2 preview show.
    ''' It changes only in UpdateRuleControls, so handlers running before that call still see the
    ''' previous rule.
    ''' </summary>
    Private SelectedRuleIdx As Integer = 0 'index in combobox
    ''' <summary>
    ''' One rule. Formula is the editor text, CellFormat stays Nothing until a format is chosen, and
    ''' Filter holds any of the letters B, M and T.
    ''' </summary>
    Private Class ConditionalFormattingRule
        Public Property Formula As String
        Public Property CellFormat As FormatCellsData
        Public Property Filter As String
    End Class
    Private _ConditionalRules As IList(Of ConditionalFormattingRule) = Nothing
    ''' <summary>
    ''' Created lazily with one blank rule, so SelectedConditionalRule has an item 0 to return even
    ''' before Formula is set.
    ''' </summary>
    Private ReadOnly Property ConditionalRules As IList(Of ConditionalFormattingRule)
        Get
            If _ConditionalRules Is Nothing Then
                _ConditionalRules = New List(Of ConditionalFormattingRule)
                _ConditionalRules.Add(New ConditionalFormattingRule)
            End If
            Return _ConditionalRules
        End Get
    End Property
    Private ReadOnly Property SelectedConditionalRule As ConditionalFormattingRule 'Returns the first rule if SelectedRuleIdx is not valid
        Get
            If SelectedRuleIdx >= ConditionalRules.Count Then
                Return ConditionalRules.Item(0)
            End If
            Return ConditionalRules.Item(SelectedRuleIdx)
        End Get
    End Property
    ''' <summary>
    ''' Rows 0 and 3 of TableLayoutPanel1 are auto-sized only in conditional mode. Row 2 is
    ''' auto-sized only when the filter is also allowed. Otherwise each row is collapsed to height
    ''' 0.
    ''' </summary>
    Public Sub New(ByVal conditionalFormat As Boolean, Optional ByVal allowConditionalFormatFilter As Boolean = False)
        MyBase.New()
        Me._ConditionalFormat = conditionalFormat
        Me._AllowConditionalFormatFilter = allowConditionalFormatFilter
        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ' The active worksheet of this view is the one whose cell B2 previews rule formats.
        Me.MyWorkbookView1.BackgroundCalculation = False
        Me.MyWorkbookView1.ContextMenuStrip = Nothing
        wsheet = MyWorkbookView1.ActiveWorksheet
        Values = wsheet
        Settings = Common.SingleAPI.QDVModuleSettings
        ' A saved size of -1 keeps the designer size.
        Me.Width = If(Settings.FormulaEditorWidth <> -1, Settings.FormulaEditorWidth, Me.Width)
        Me.Height = If(Settings.FormulaEditorHeight <> -1, Settings.FormulaEditorHeight, Me.Height)
        Me.Bounds = CommonUtility.ConstrainToScreen(Me.Bounds)
        If conditionalFormat Then
            Me.TableLayoutPanel1.RowStyles(0).SizeType = SizeType.AutoSize
            If allowConditionalFormatFilter Then
                Me.TableLayoutPanel1.RowStyles(2).SizeType = SizeType.AutoSize
            Else
                Me.TableLayoutPanel1.RowStyles(2).SizeType = SizeType.Absolute
                Me.TableLayoutPanel1.RowStyles(2).Height = 0.0
            End If
            Me.TableLayoutPanel1.RowStyles(3).SizeType = SizeType.AutoSize
        Else
            Me.TableLayoutPanel1.RowStyles(0).SizeType = SizeType.Absolute
            Me.TableLayoutPanel1.RowStyles(0).Height = 0.0
            Me.TableLayoutPanel1.RowStyles(2).SizeType = SizeType.Absolute
            Me.TableLayoutPanel1.RowStyles(2).Height = 0.0
            Me.TableLayoutPanel1.RowStyles(3).SizeType = SizeType.Absolute
            Me.TableLayoutPanel1.RowStyles(3).Height = 0.0
        End If
    End Sub
    Public Property AvailableFields As List(Of String)
    Public Property AvailableFieldNames As Dictionary(Of String, String)
    Private _ConditionalFormat As Boolean
    Private _AllowConditionalFormatFilter As Boolean
    Public ReadOnly Property ConditionalFormat As Boolean
        Get
            Return _ConditionalFormat
        End Get
    End Property
    Public ReadOnly Property AllowConditionalFormatFilter As Boolean
        Get
            Return _AllowConditionalFormatFilter
        End Get
    End Property
    Private _formula As String
    ''' <summary>
    ''' The setter replaces every rule and resets cmbRule. The getter returns text stored by the
    ''' setter, btnOK or Enter, not the live editor text.
    ''' </summary>
    Public Property Formula() As String
        Set(ByVal value As String)
            _formula = value
            If Me.ConditionalFormat Then
                Me.ConditionalRules.Clear() 'clear
                ClearRulesComboBox()
                ' Rules are separated by "|$|" and fields by "|~|". The fields are: formula, bold,
                ' italic, underline, strikethrough, font, back and pattern colors as ARGB integers
                ' (blank when unset), color index, back color index, pattern color index, pattern
                ' style, and optionally the filter. Example:
                ' "=[K]>0|~|1|~|-3|~|-3|~|-3|~||~||~||~|-3|~|-3|~|-3|~|-3|~|BM" gives one rule
                ' with bold "1", no explicit colors, and filter "BM".
                Dim rules() As String = value.Split(New String() {"|$|"}, StringSplitOptions.None)
                For Each rule As String In rules
                    Dim r As New ConditionalFormattingRule
                    ' The rule is added to the list and cmbRule before its fields are filled; the
                    ' list holds the same object, so the assignments below still reach it.
                    InsertRule(r, -1) 'append to rule list
                    Dim infos() As String = rule.Split(New String() {"|~|"}, StringSplitOptions.None)
                    r.Formula = infos(0)
                    ' A rule with fewer than 12 fields, such as a plain formula with no "|~|",
                    ' keeps CellFormat Nothing and is skipped when btnOK writes the rules back.
                    If infos.Count >= 12 Then
                        r.CellFormat = New FormatCellsData
                        With r.CellFormat
                            ' The strings convert implicitly to the property types, so the "-3"
                            ' values written by btnOK read back unchanged.
                            .FontBold = infos(1)
                            .FontItalic = infos(2)
                            .FontUnderline = infos(3)
                            .FontStrikeThrough = infos(4)
                            If infos(5) <> "" Then
                                .FontColor = System.Drawing.Color.FromArgb(CInt(infos(5)))
                            End If
                            If infos(6) <> "" Then
                                .BackColor = System.Drawing.Color.FromArgb(CInt(infos(6)))
                            End If
                            If infos(7) <> "" Then
                                .PatternColor = System.Drawing.Color.FromArgb(CInt(infos(7)))
                            End If
                            .ColorIndex = infos(8)
                            .BackColorIndex = infos(9)
                            .PatternColorIndex = infos(10)
                            .PatternStyle = CInt(infos(11))
                            Paintcell()
                        End With
                    End If
                    ' Only a 13th field is a filter. An empty Filter is shown by
                    ' UpdateFormattingFilter as all three boxes checked.
                    If infos.Count > 12 Then
                        r.Filter = infos(12)
                    Else
                        r.Filter = ""
                    End If
                Next
                ' Shows the selected rule's filter letters after parsing.
                UpdateFormattingFilter()
            Else
                ' Non-conditional mode keeps a single rule holding the whole text.
                ConditionalRules.Clear()
                Dim r As New ConditionalFormattingRule
                r.Formula = value
                InsertRule(r, -1)
            End If
        End Set
        Get
            Return _formula
        End Get
    End Property
    ''' <summary>
    ''' Copies the selected rule's format onto preview cell B2 through
    ''' clCommandLauncher.ExcelFormatCells, using the view's workbook set. The sheet is unprotected
    ''' only for this step. With no format, B2 keeps whatever ClearFormat or an earlier paint left
    ''' there.
    ''' </summary>
    Private Sub Paintcell()
        If Me.SelectedConditionalRule.CellFormat Is Nothing Then Exit Sub
        wsheet.Unprotect("")
        Dim r As SpreadsheetGear.IRange = wsheet.Cells("B2")
        r.Select()
        Dim launcher As New clCommandLauncher(Nothing)
        launcher.Workbookset = MyWorkbookView1.ActiveWorkbookSet
        launcher.ExcelFormatCells(r, Me.SelectedConditionalRule.CellFormat)
        wsheet.Protect("")
    End Sub
    Private Sub lstFields_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' Collapses the selection to its end; Timer1 then reselects the token around the caret.
        txtFormula.Select(txtFormula.SelectionStart + txtFormula.SelectionLength, 0)
        Timer1.Start()
    End Sub
    Private Sub frmFormulaEditor_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Read back by the constructor the next time the form opens.
        Settings.FormulaEditorWidth = Me.Width
        Settings.FormulaEditorHeight = Me.Height
    End Sub
    Private Sub frmFormulaEditor_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter accepts the text only in non-conditional mode. Conditional mode goes through
        ' btnOK, which serializes the rule list.
        If e.KeyChar = ChrW(13) And Not Me.ConditionalFormat Then
            e.Handled = True
            _formula = txtFormula.Text
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' AvailableFieldNames must be set before the form loads. Column 0 gets the full name, column 1
    ''' the text after the first "/", column 2 the text before it, and column 3 the key. Example:
    ''' "Cost / Labour" gives "Labour" and "Cost". A name without "/" makes IndexOf return -1, so
    ''' Mid starts at 1: column 1 gets the full name and column 2 stays empty.
    ''' </summary>
    Private Sub frmFormulaEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If AvailableFieldNames.Count > 0 Then
            ListView1.Items.Clear()
            For cpt = 0 To AvailableFieldNames.Count - 1
                Dim LstItem As ListViewItem = ListView1.Items.Add(AvailableFieldNames.Values(cpt))
                Dim Fm1 As String = AvailableFieldNames.Values(cpt)
                Dim deb As Integer = Fm1.IndexOf("/")
                Dim Fm2 As String = Mid(Fm1, deb + 2, Fm1.Length)
                LstItem.SubItems.Add(Fm2.Trim)
                Dim Fm3 As String = If(deb > 0, Mid(Fm1, 1, deb), "")
                LstItem.SubItems.Add(Fm3.Trim)
                LstItem.SubItems.Add(AvailableFieldNames.Keys(cpt))
            Next
            ' Clearing m_SortingColumn makes ColumnClick sort ascending by SortColumn (initially
            ' 3, the key column) instead of toggling.
            m_SortingColumn = Nothing
            ColumnClick(ListView1, SortColumn)
        End If
        ' Shows the selected rule, which is rule 0 at load, with the caret at the end.
        txtFormula.Text = Me.SelectedConditionalRule.Formula
        txtFormula.Select(txtFormula.Text.Length, 0)
        txtFormula.Focus()
        txtFormula.Select()
    End Sub
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If ConditionalFormat Then
            ' The editor text and filter reach a rule only when cmbRule changes, so the current
            ' ones are stored here before serializing.
            Me.SelectedConditionalRule.Formula = txtFormula.Text
            ApplyFormattingFilter()
            _formula = ""
            For cpt As Integer = 0 To ConditionalRules.Count - 1 'iterate on rules
                ' Rules without a CellFormat are left out of the result.
                If ConditionalRules(cpt).CellFormat Is Nothing Then
                    Continue For
                End If
                If _formula.Length > 0 Then
                    _formula &= "|$|"
                End If
                Dim cellFormat As FormatCellsData = ConditionalRules(cpt).CellFormat
                _formula &= ConditionalRules(cpt).Formula
                ' Zero values are written as -3. Colors are written as ARGB, or blank when
                ' Color.IsEmpty, matching what the setter parses.
                _formula &= "|~|" & If(cellFormat.FontBold <> 0, cellFormat.FontBold, -3)
                _formula &= "|~|" & If(cellFormat.FontItalic <> 0, cellFormat.FontItalic, -3)
                _formula &= "|~|" & If(cellFormat.FontUnderline <> 0, CInt(cellFormat.FontUnderline), -3)
                _formula &= "|~|" & If(cellFormat.FontStrikeThrough <> 0, cellFormat.FontStrikeThrough, -3)
                _formula &= "|~|" & If(cellFormat.FontColor.IsEmpty = False, CType(cellFormat.FontColor, System.Drawing.Color).ToArgb.ToString, "")
                _formula &= "|~|" & If(cellFormat.BackColor.IsEmpty = False, CType(cellFormat.BackColor, System.Drawing.Color).ToArgb.ToString, "")
                _formula &= "|~|" & If(cellFormat.PatternColor.IsEmpty = False, CType(cellFormat.PatternColor, System.Drawing.Color).ToArgb.ToString, "")
                _formula &= "|~|" & cellFormat.ColorIndex
                _formula &= "|~|" & cellFormat.BackColorIndex
                _formula &= "|~|" & cellFormat.PatternColorIndex
                _formula &= "|~|" & CInt(cellFormat.PatternStyle)
                ' Without filter permission every rule has exactly 12 fields.
                If Me.AllowConditionalFormatFilter Then
                    _formula &= "|~|" & ConditionalRules(cpt).Filter
                End If
            Next
            ' When no rule had a format, the result is "=" rather than an empty string.
            If _formula = "" Then _formula = "="
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            _formula = txtFormula.Text
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' True while Selection has a whole [token] selected, so the next arrow key collapses that
    ''' selection instead of reselecting.
    ''' </summary>
    Dim txtSelected As Boolean = False
    ''' <summary>
    ''' KeyDown runs before the text box moves the caret. With a token selected, Left/Up put the
    ''' caret one past its start, so the arrow's own move lands it before "[". Right/Down put it one
    ''' before the end, so it lands after "]"; the clamp keeps the position non-negative. Without a
    ''' selection, Selection uses the caret before the move, and Timer1 runs it again afterwards.
    ''' </summary>
    Private Sub txtFormula_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFormula.KeyDown
        Dim RES_MINI As Integer = 0
        Select Case e.KeyCode
            Case Keys.Left, Keys.Up
                If txtSelected = False Then
                    Call Selection()
                    Timer1.Start()
                Else
                    RES_MINI = txtFormula.SelectionStart + 1
                    txtFormula.Select(RES_MINI, 0)
                    txtSelected = False
                End If
            Case Keys.Right, Keys.Down
                If txtSelected = False Then
                    Call Selection()
                    Timer1.Start()
                Else
                    RES_MINI = If(txtFormula.SelectionStart + txtFormula.SelectionLength - 1 < 0, 0, txtFormula.SelectionStart + txtFormula.SelectionLength - 1)
                    txtFormula.Select(RES_MINI, 0)
                    txtSelected = False
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Last key inserted from the list. Clicking the same item again inserts nothing until a left
    ''' click in txtFormula clears this.
    ''' </summary>
    Dim OldtxtSelected As String
    Private Sub txtFormula_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtFormula.MouseClick
        OldtxtSelected = ""
        If e.Button = MouseButtons.Left Then
            Call Selection()
        End If
    End Sub
    ''' <summary>
    ''' Selects the [..] token that contains the caret. Trace with "=[A]+[B]" and caret 2: "]" is at
    ''' 3 and the next "[" is at 5, after it, so the start comes from LastIndexOf("[") in "=[A",
    ''' which is 1, and "[A]" is selected. With caret 4, "[" at 5 comes before "]" at 7, so the
    ''' caret is outside any token and nothing is selected.
    ''' </summary>
    Private Sub Selection()
        txtSelected = False
        Dim Deb As Integer = txtFormula.SelectionStart
        Dim Position As Integer = txtFormula.Text.IndexOf("]", Deb)
        If Position < 0 Then Exit Sub
        Dim PositionA As Integer = txtFormula.Text.IndexOf("[", Deb)
        ' The > 0 test lets a "[" at index 0 fall through, so a token starting the text with the
        ' caret at 0 is still selected.
        If PositionA > 0 And PositionA < Position Then Exit Sub
        If PositionA < 0 Or Position < PositionA Then PositionA = txtFormula.Text.Substring(0, Position).LastIndexOf("[")
        If PositionA < 0 Then Exit Sub
        If Position <= PositionA Then Exit Sub
        txtFormula.Select(PositionA, Position - PositionA + 1)
        txtSelected = True
    End Sub
    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.Click
        ' Wired to Click. The key replaces the current selection, so a token picked by Selection
        ' is swapped for the clicked field.
        If OldtxtSelected <> ListView1.SelectedItems(0).SubItems(3).Text Then
            txtFormula.SelectedText = "[" & ListView1.SelectedItems(0).SubItems(3).Text & "]"
            txtFormula.Select(txtFormula.SelectionStart + txtFormula.SelectionLength, 0)
            OldtxtSelected = ListView1.SelectedItems(0).SubItems(3).Text
            Timer1.Start()
        End If
    End Sub
    ''' <summary>
    ''' Column used by the initial sort in Load; 3 is the key column.
    ''' </summary>
    Dim SortColumn As Integer = 3
    Private Sub ListView1_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles ListView1.ColumnClick
        SortColumn = e.Column
        ColumnClick(ListView1, SortColumn)
    End Sub
    Private m_SortingColumn As ColumnHeader
    ''' <summary>
    ''' The header text records the sort state: "&gt;&gt;" means ascending and "&lt;&lt;"
    ''' descending. Clicking the same column whose header starts with "&gt;&gt;" sorts descending;
    ''' every other case sorts ascending. The old two-character marker is stripped before the new
    ''' one is added. Example: clicking "Key" twice gives "&gt;&gt;Key", then "&lt;&lt;Key".
    ''' </summary>
    Private Sub ColumnClick(ByRef Lv As ListView, ByVal column As Integer)
        ' Get the new sorting column.
        Dim new_sorting_column As ColumnHeader = Lv.Columns(column)
        ' Figure out the new sorting order.
        Dim sort_order As System.Windows.Forms.SortOrder
        If m_SortingColumn Is Nothing Then
            ' New column. Sort ascending.
            sort_order = SortOrder.Ascending
        Else
            ' See if this is the same column.
            If new_sorting_column.Equals(m_SortingColumn) Then
                ' Same column. Switch the sort order.
                If m_SortingColumn.Text.StartsWith(">>") Then
                    sort_order = SortOrder.Descending
                Else
                    sort_order = SortOrder.Ascending
                End If
            Else
                ' New column. Sort ascending.
                sort_order = SortOrder.Ascending
            End If
            ' Remove the old sort indicator.
            m_SortingColumn.Text =
            m_SortingColumn.Text.Substring(2)
        End If
        ' Display the new sort order.
        m_SortingColumn = new_sorting_column
        ' The StartsWith guards stop a second marker when the header already has one, as after
        ' Load clears m_SortingColumn without stripping it.
        If sort_order = SortOrder.Ascending And Not m_SortingColumn.Text.StartsWith(">") Then
            m_SortingColumn.Text = ">>" & m_SortingColumn.Text
        ElseIf sort_order = SortOrder.Descending And Not m_SortingColumn.Text.StartsWith("<") Then
            m_SortingColumn.Text = "<<" & m_SortingColumn.Text
        End If
        ' Create a comparer.
        Lv.ListViewItemSorter =
        New ListViewComparer(column, sort_order)
        ' Sort.
        Lv.Sort()
        ' Alternating stripes are recomputed because sorting changed the row order.
        Dim GoColor As Boolean
        For i = 0 To Lv.Items.Count - 1 'Sinon le contenu de suited ne se met pas en place
            If GoColor Then
                Lv.Items(i).BackColor = Color.AliceBlue
            Else
                Lv.Items(i).BackColor = SystemColors.Window
            End If
            GoColor = Not GoColor
        Next
    End Sub
    ''' <summary>
    ''' One-shot: focuses the editor and reselects the token after the triggering click or key has
    ''' been processed, then stops itself.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        txtFormula.Focus()
        txtFormula.Select()
        Call Selection()
        Timer1.Stop()
    End Sub
    Private Sub TxbSearch_GotFocus(sender As Object, e As EventArgs) Handles TxbSearch.GotFocus
        TxbSearch.Select(0, TxbSearch.TextLength)
    End Sub
    ''' <summary>
    ''' F3 in the search box, btnInfo1 or the list starts the search one past the current match.
    ''' HideSelection False keeps the match visible when the list lacks focus.
    ''' </summary>
    Private Sub TxbSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxbSearch.KeyDown, btnInfo1.KeyDown, ListView1.KeyDown
        Select Case e.KeyCode
            Case Keys.F3
                NextResearch += 1
                TxbSearch_TextChanged(sender, e)
                ListView1.HideSelection = False
        End Select
    End Sub
    Private Sub TxbSearch_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TxbSearch.MouseClick
        TxbSearch.Select(0, TxbSearch.TextLength)
    End Sub
    ''' <summary>
    ''' Rebuilds the list from the names and keys that contain the text, then selects and scrolls to
    ''' the first row at or after NextResearch whose columns contain it. NextResearch returns to 0
    ''' when the filtered list is shorter than it. On a miss from a nonzero start the search
    ''' restarts once at 0; that call starts at 0, so it cannot recurse again.
    ''' </summary>
    Private Sub TxbSearch_TextChanged(sender As Object, e As EventArgs) Handles TxbSearch.TextChanged
        WantedElement()
        If NextResearch >= ListView1.Items.Count Then
            NextResearch = 0
        End If
        Dim Retour As Integer = ReturnRow(ListView1, TxbSearch.Text)
        If Retour <> -1 Then
            ListView1.Items(Retour).Selected = True
            ListView1.TopItem = ListView1.Items(Retour)
            NextResearch = Retour
        Else
            If NextResearch <> 0 Then
                NextResearch = 0
                TxbSearch_TextChanged(sender, e)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Joins each row's subitem texts with spaces and matches case-insensitively, scanning
    ''' ListView1 from NextResearch to the end. Returns -1 and plays the asterisk sound on a miss.
    ''' </summary>
    Public Function ReturnRow(ByVal Lview As ListView, ByVal TxtSearch As String) As Integer
        For Cpt = NextResearch To ListView1.Items.Count - 1
            Dim Res As String = ""
            For Cpo = 0 To ListView1.Items(Cpt).SubItems.Count - 1
                Res &= " " & ListView1.Items(Cpt).SubItems(Cpo).Text
            Next
            If Res.ToUpper.Contains(TxtSearch.ToUpper) Then
                Return Cpt
            End If
        Next
        My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
        Return -1
    End Function
    Private Sub btnInfo_MouseHover(sender As Object, e As EventArgs) Handles btnInfo.MouseHover
        Dim Po As New Point
        ' Puts the label's right edge 3 px left of the button, 16 px lower.
        Po.X = btnInfo.Location.X - lblText.Width - 3
        Po.Y = btnInfo.Location.Y + 16
        lblText.Location = Po
        lblText.Visible = True
    End Sub
    Private Sub btnInfo_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo.MouseLeave
        lblText.Visible = False
    End Sub
    Private Sub btnInfo1_MouseHover(sender As Object, e As EventArgs) Handles btnInfo1.MouseHover
        Dim Po As New Point
        Po.X = btnInfo1.Location.X - lblText1.Width - 3
        ' Puts the label above and left of the button, 3 px clear on both sides.
        Po.Y = btnInfo1.Location.Y - lblText1.Height - 3
        lblText1.Location = Po
        lblText1.Visible = True
    End Sub
    Private Sub btnInfo1_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo1.MouseLeave
        lblText1.Visible = False
    End Sub
    Private Sub btnInfo1_Click(sender As Object, e As EventArgs) Handles btnInfo1.Click
        ' Restarts searching from the first row and refilters the list.
        NextResearch = 0
        WantedElement()
    End Sub
    ''' <summary>
    ''' Restripes every row, then colours each row whose joined text contains the search text
    ''' LightSteelBlue. Plays the asterisk sound when no row matches.
    ''' </summary>
    Private Sub Remplissage()
        ListView1.HideSelection = True
        Dim trouve As Boolean
        Dim GoColor As Boolean
        For i = 0 To ListView1.Items.Count - 1 'Remet tout a l'original
            If GoColor Then
                ListView1.Items(i).BackColor = Color.AliceBlue
            Else
                ListView1.Items(i).BackColor = SystemColors.Window
            End If
            GoColor = Not GoColor
        Next
        For Cpt = 0 To ListView1.Items.Count - 1 'Remet tout a l'original
            Dim Res As String = ""
            For Cpo = 0 To ListView1.Items(Cpt).SubItems.Count - 1
                Res &= " " & ListView1.Items(Cpt).SubItems(Cpo).Text
            Next
            If Res.ToUpper.Contains(TxbSearch.Text.ToUpper) Then
                ListView1.Items(Cpt).BackColor = Color.LightSteelBlue
                trouve = True
            End If
        Next
        If Not trouve Then
            My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
        End If
    End Sub
    ''' <summary>
    ''' Uses the same column split as Load on the matching entries; an empty search text matches
    ''' every entry. Rows are restriped, and the asterisk sound plays when nothing matches.
    ''' </summary>
    Private Sub WantedElement()
        ListView1.Items.Clear()
        Dim Trouve As Boolean
        For cpt = 0 To AvailableFieldNames.Count - 1
            If AvailableFieldNames.Keys(cpt).ToUpper.Contains(TxbSearch.Text.ToUpper) Or _
            AvailableFieldNames.Values(cpt).ToUpper.Contains(TxbSearch.Text.ToUpper) Then
                Dim LstItem As ListViewItem = ListView1.Items.Add(AvailableFieldNames.Values(cpt))
                Dim Fm1 As String = AvailableFieldNames.Values(cpt)
                Dim deb As Integer = Fm1.IndexOf("/")
                Dim Fm2 As String = Mid(Fm1, deb + 2, Fm1.Length)
                LstItem.SubItems.Add(Fm2.Trim)
                Dim Fm3 As String = If(deb > 0, Mid(Fm1, 1, deb), "")
                LstItem.SubItems.Add(Fm3.Trim)
                LstItem.SubItems.Add(AvailableFieldNames.Keys(cpt))
                Trouve = True
            End If
        Next
        Dim GoColor As Boolean
        For i = 0 To ListView1.Items.Count - 1 'Remet tout a l'original
            If GoColor Then
                ListView1.Items(i).BackColor = Color.AliceBlue
            Else
                ListView1.Items(i).BackColor = SystemColors.Window
            End If
            GoColor = Not GoColor
        Next
        If Not Trouve Then
            My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
        End If
    End Sub
    Private Sub BtnFormat_Click(sender As Object, e As EventArgs) Handles BtnFormat.Click
        wsheet.Unprotect("")
        ' A Static local keeps its value across clicks on this form, so the dialog reopens on the
        ' last chosen tab; it starts on Fill.
        Static newCategory As FormatCells.CategoryFlags = FormatCells.CategoryFlags.Fill
        Try
            ' B2 is selected so the dialog's RangeSelection is the preview cell. Only Font and
            ' Fill are offered, with font name, size, superscript and subscript disabled.
            wsheet.Cells("B2").Select()
            Dim dialog As New FormatCells.FormatCellsDialog(Me.MyWorkbookView1.RangeSelection, CategoryFlags.Font Or CategoryFlags.Fill, newCategory)
            dialog.DisabledFontCategory = ucFormatCellsFont.FormatDefinedFlags.Name Or ucFormatCellsFont.FormatDefinedFlags.Size Or ucFormatCellsFont.FormatDefinedFlags.Superscript Or ucFormatCellsFont.FormatDefinedFlags.Subscript
            If dialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                newCategory = dialog.SelectedCategory
                MergeCellFormats(dialog.OutputFields)
                Paintcell()
            End If
            dialog.Dispose()
            dialog = Nothing
        Catch ex As Exception
            MyError(ex, True)
        End Try
        ' Runs after the Try, so the sheet is protected again even when the dialog throws.
        wsheet.Protect("")
    End Sub
    ''' <summary>
    ''' A rule without a format takes the dialog output whole. Otherwise each output field that is
    ''' not -3 overwrites the stored one. An explicit color sets the matching index to -3; a non -3
    ''' index in the same output then wins. Example: stored FontColor red with ColorIndex 5, new
    ''' FontColor blue with ColorIndex -3, gives blue and -3.
    ''' </summary>
    Private Sub MergeCellFormats(newFormat As FormatCellsData)
        'merge cell format
        If Me.SelectedConditionalRule.CellFormat Is Nothing Then
            Me.SelectedConditionalRule.CellFormat = newFormat
        Else
            With Me.SelectedConditionalRule.CellFormat
                If newFormat.FontBold <> -3 Then .FontBold = newFormat.FontBold
                If newFormat.FontItalic <> -3 Then .FontItalic = newFormat.FontItalic
                If newFormat.FontUnderline <> -3 Then .FontUnderline = newFormat.FontUnderline
                If newFormat.FontStrikeThrough <> -3 Then .FontStrikeThrough = newFormat.FontStrikeThrough
                If Not newFormat.FontColor.IsEmpty Then .ColorIndex = -3 : .FontColor = newFormat.FontColor
                If Not newFormat.BackColor.IsEmpty Then .BackColorIndex = -3 : .BackColor = newFormat.BackColor
                If Not newFormat.PatternColor.IsEmpty Then .PatternColorIndex = -3 : .PatternColor = newFormat.PatternColor
                If newFormat.ColorIndex <> -3 Then .ColorIndex = newFormat.ColorIndex
                If newFormat.BackColorIndex <> -3 Then .BackColorIndex = newFormat.BackColorIndex
                If newFormat.PatternColorIndex <> -3 Then .PatternColorIndex = newFormat.PatternColorIndex
                If newFormat.PatternStyle <> -3 Then .PatternStyle = newFormat.PatternStyle
            End With
        End If
    End Sub
    Private Sub btnClearFormat_Click(sender As Object, e As EventArgs) Handles btnClearFormat.Click
        ' With CellFormat Nothing the rule is dropped when btnOK serializes.
        Me.SelectedConditionalRule.CellFormat = Nothing
        ClearFormat()
    End Sub
    ''' <summary>
    ''' Resets preview cell B2 to black, non-bold text with no fill or pattern.
    ''' </summary>
    Private Sub ClearFormat()
        wsheet.Unprotect("")
        wsheet.Cells("B2").Font.Bold = False
        wsheet.Cells("B2").Font.Italic = False
        wsheet.Cells("B2").Font.Strikethrough = False
        wsheet.Cells("B2").Font.Underline = 0
        wsheet.Cells("B2").Font.Color = SpreadsheetGear.Colors.Black
        wsheet.Cells("B2").Interior.Color = Nothing
        wsheet.Cells("B2").Interior.PatternColor = Nothing
        wsheet.Cells("B2").Interior.Pattern = SpreadsheetGear.Pattern.None
        wsheet.Protect("")
    End Sub
    Private Const MAX_RULE_COUNT = 10
    ''' <summary>
    ''' Maps filter letters to the checkboxes. Example: stored "bt" becomes "BT", checking Branches
    ''' and Totals only. An empty filter shows all three checked.
    ''' </summary>
    Private Sub UpdateFormattingFilter()
        If Me.ConditionalFormat AndAlso Me.AllowConditionalFormatFilter Then
            Dim filterText As String = Me.SelectedConditionalRule.Filter
            If String.IsNullOrEmpty(filterText) Then
                filterText = "BMT" 'default all turned on
            End If
            filterText = filterText.ToUpper
            Me.ChbBranches.Checked = filterText.Contains("B")
            Me.ChbMinutes.Checked = filterText.Contains("M")
            Me.ChbTotals.Checked = filterText.Contains("T")
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the letters from the checkboxes in B, M, T order. All unchecked gives "", which
    ''' reads back as all checked.
    ''' </summary>
    Private Sub ApplyFormattingFilter()
        If Me.ConditionalFormat AndAlso Me.AllowConditionalFormatFilter Then
            Me.SelectedConditionalRule.Filter = ""
            If Me.ChbBranches.Checked Then Me.SelectedConditionalRule.Filter &= "B"
            If Me.ChbMinutes.Checked Then Me.SelectedConditionalRule.Filter &= "M"
            If Me.ChbTotals.Checked Then Me.SelectedConditionalRule.Filter &= "T"
        End If
    End Sub
    ''' <summary>
    ''' Runs when the last cmbRule item is picked. cmbRule then shows that item, so refusal or
    ''' cancel restores the previous selection. Every item except the last is passed as a taken
    ''' name.
    ''' </summary>
    Private Sub InsertNewRule()
        'insert after selected rule, always current when clicked
        If ConditionalRules.Count = MAX_RULE_COUNT Then
            MsgBox(String.Format(My.Resources.CannotCreateMoreThanMaxConditionalRules, MAX_RULE_COUNT), MsgBoxStyle.Exclamation, "", Nothing)
            Me.cmbRule.SelectedIndex = Me.SelectedRuleIdx
            Return
        End If
        Dim dialog As New InsertConditionalRuleDialog()
        Dim existingRuleNames As New List(Of String)
        For cpt As Integer = 0 To Me.cmbRule.Items.Count - 2
            existingRuleNames.Add(Me.cmbRule.Items(cpt).ToString)
        Next
        dialog.ExistingRuleNames = existingRuleNames
        If dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            'insert rule
            Dim rule As New ConditionalFormattingRule()
            rule.Formula = ""
            rule.Filter = ""
            ' A fresh empty format keeps the new rule in the output of btnOK even if it is never
            ' formatted.
            rule.CellFormat = New FormatCellsData()
            Dim newIndex As Integer = InsertRule(rule, dialog.InsertPosition)
            Dim wasIgnoring As Boolean = Me.ignore_cmbRule_SelectedIndexChanged
            ' Suppresses the combo handler while selecting the new rule; the editor text was
            ' already saved before InsertNewRule ran.
            Me.ignore_cmbRule_SelectedIndexChanged = True
            Me.cmbRule.SelectedIndex = newIndex
            Me.ignore_cmbRule_SelectedIndexChanged = wasIgnoring
            UpdateRuleControls()
        Else
            Me.cmbRule.SelectedIndex = Me.SelectedRuleIdx
        End If
    End Sub
    ''' <summary>
    ''' A negative beforeRule appends; the combo entry goes before the last item, which stays the
    ''' add-rule entry. Otherwise the rule and its entry are inserted at beforeRule, keeping both
    ''' lists aligned. Returns the new index, or -1 for Nothing.
    ''' </summary>
    Private Function InsertRule(ByVal newRule As ConditionalFormattingRule, ByVal beforeRule As Integer) As Integer
        'insert a new rule into this worksheet
        If newRule Is Nothing Then
            Return -1 'invalid index
        End If
        Dim idx As Integer = -1
        If beforeRule < 0 Then 'add at the end
            ConditionalRules.Add(newRule)
            idx = ConditionalRules.Count - 1
            Me.cmbRule.Items.Insert(Me.cmbRule.Items.Count - 1, "New rule")
        Else 'insert inbetween
            idx = beforeRule
            ConditionalRules.Insert(beforeRule, newRule)
            Me.cmbRule.Items.Insert(beforeRule, "New rule")
        End If
        UpdateNamesInRulesComboBox()
        Return idx
    End Function
    ''' <summary>
    ''' Labels are 1-based: the rule at index 0 is labelled with "1". The last (add-rule) item is
    ''' untouched.
    ''' </summary>
    Private Sub UpdateNamesInRulesComboBox()
        'update labels in combobox
        For cpt As Integer = 0 To Me.cmbRule.Items.Count - 2
            Me.cmbRule.Items(cpt) = String.Format(My.Resources.ConditionalRuleWithNr, (cpt + 1).ToString)
        Next
    End Sub
    Private Sub ClearRulesComboBox()
        ' Removes from the end down to index 0 so removals do not shift the remaining indices; the
        ' last item stays.
        For idx As Integer = Me.cmbRule.Items.Count - 2 To 0 Step -1
            Me.cmbRule.Items.RemoveAt(idx)
        Next
    End Sub
    ''' <summary>
    ''' Set while code changes cmbRule itself, so the handler neither saves nor inserts.
    ''' </summary>
    Private ignore_cmbRule_SelectedIndexChanged As Boolean = False
    Private Sub cmbRule_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbRule.SelectedIndexChanged
        If Not Me.ignore_cmbRule_SelectedIndexChanged Then
            ' SelectedRuleIdx still points at the previous rule here, so its editor text and
            ' filter are saved before switching.
            Me.SelectedConditionalRule.Formula = Me.txtFormula.Text
            ApplyFormattingFilter()
            If Me.cmbRule.SelectedIndex = Me.cmbRule.Items.Count - 1 Then
                InsertNewRule()
            Else
                UpdateRuleControls()
            End If
        End If
    End Sub
    Private Sub frmFormulaEditor_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ' Column widths follow the list's new width.
        AdjustResize()
    End Sub
    Private Sub UpdateRuleControls()
        ' The index is set first so the following calls read the new rule; ClearFormat runs before
        ' Paintcell so an unformatted rule shows a plain B2.
        Me.SelectedRuleIdx = Me.cmbRule.SelectedIndex
        ClearFormat()
        Paintcell()
        UpdateFormattingFilter()
        Me.txtFormula.Text = Me.SelectedConditionalRule.Formula
    End Sub
    ''' <summary>
    ''' Each width is a percentage of the list width; 31+25+18+24 is 98. Example: width 500 gives
    ''' 155, 125, 90 and 120. The / operator gives a Double, which Width converts back to Integer.
    ''' </summary>
    Private Sub AdjustColumn(ByVal lw As ListView, ByVal LgCol() As Integer)
        Dim sizePx As Point = lw.Size
        For col As Integer = 0 To lw.Columns.Count - 1
            lw.Columns(col).Width = LgCol(col) / 100 * sizePx.X
        Next
    End Sub
    Private Sub AdjustResize()
        AdjustColumn(ListView1, New Integer() {31, 25, 18, 24})
    End Sub
    Private Sub BtnDeleteRule_Click(sender As Object, e As EventArgs) Handles BtnDeleteRule.Click
        Dim wasIgnoring As Boolean = Me.ignore_cmbRule_SelectedIndexChanged
        Try
            ' The last remaining rule is emptied rather than removed.
            If ConditionalRules.Count = 1 Then 'single item available only, clear item
                Me.txtFormula.Text = ""
                Me.SelectedConditionalRule.CellFormat = Nothing
                ClearFormat()
            Else
                ' The handler is suppressed while the rule and its combo entry are removed at the
                ' same index. Labels are renumbered and the first rule is selected. The flag is
                ' restored before UpdateRuleControls and again in Finally.
                Me.ignore_cmbRule_SelectedIndexChanged = True
                ConditionalRules.RemoveAt(SelectedRuleIdx)
                Me.cmbRule.Items.RemoveAt(Me.SelectedRuleIdx)
                UpdateNamesInRulesComboBox()
                cmbRule.SelectedIndex = 0
                Me.ignore_cmbRule_SelectedIndexChanged = wasIgnoring
                UpdateRuleControls()
            End If
        Catch ex As Exception

        Finally
            Me.ignore_cmbRule_SelectedIndexChanged = wasIgnoring
        End Try
    End Sub
End Class
