' Runs a find-and-replace dialog over one of two targets: the SpreadsheetGear workbook view passed
' to the constructor, or, when none is passed, the estimate area named by the code from
' frmestimate.WhereAmI, where the work goes to that area's own Search method. Options come from
' the shared QDVSettingsMain object in Load, row and text mode are written back on each search,
' and all options are saved on closing. ReInitSearch ties the controls to the search: any change
' to the text, an option or the chosen column calls Reinit, so the next click starts a fresh
' search instead of continuing. Replace works only under code "M", where varcols and ColumnID
' decide which buttons are enabled and what fills the drop-downs.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports MelneRia
Imports LorsaTroGroupManager
Imports Ixdaza.CommonApi

Namespace Quick_Devis.NET
Public Class frmSearch

    Friend FindIn As String
    Private clMinutes As clMinutes
    ''' <summary>
    ''' Column definitions keyed by column ID, filled only in Load under code "M"; read by
    ''' EnableDisableButtons and by the field combo handler, which are active only in that code.
    ''' </summary>
    Private varcols As Dictionary(Of String, QDAPI.ColumnDefiner)
    ''' <summary>
    ''' Empty means no column chosen. It is set from the saved setting in Load or from cmbField, and
    ''' it gates the drop-down reload and the write-back of SearchColumnID on closing.
    ''' </summary>
    Private ColumnID As String = ""
    ''' <summary>
    ''' True makes the next search restart from scratch. It is cleared only after a search finishes
    ''' without an exception.
    ''' </summary>
    Private ReInitSearch As Boolean = True
    Private Replace As Boolean = False
    Private wbview As SpreadsheetGear.Windows.Forms.WorkbookView
    Private Settings As QDAPI.QDVSettingsMain
    ''' <summary>
    ''' Stops the TextChanged handlers of cmbText and cmbText2 from re-entering each other while
    ''' each copies its text into the other.
    ''' </summary>
    Private ChangeBusy As Boolean = False

    ''' <summary>
    ''' Reads the text from whichever tab is showing, because the Replace tab has its own box,
    ''' cmbText2. The Minutes search, SearchInit and replace all use this object.
    ''' </summary>
    Private Function GetSearchData() As clMinutes.SearchData

        Dim SearchData As New clMinutes.SearchData
        If TabFind.SelectedTab Is Tab1Find Then
            SearchData.text = cmbText.Text
        Else
            SearchData.text = cmbText2.Text
        End If
        SearchData.OptionMatch = chkMatch.Checked
        SearchData.OptionWholeWord = chkWholeWord.Checked
        SearchData.OptionInWholeEstimate = chkInEstimate.Checked
        SearchData.InUserField = chkUserField.Checked
        SearchData.ColumnID = ColumnID
        Return SearchData

    End Function

    ''' <summary>
    ''' Serves both Find buttons, and BtnReplace_Click also calls it with a Nothing sender. The
    ''' Static locals keep the cursor between clicks: dsearch is the last hit, FirstFound is the
    ''' first visible hit (to detect wrap-around), FirstHidden is the first of a run of hidden hits,
    ''' and SearchRange is the scope.
    ''' </summary>
    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click, BtnFindReplace.Click

        Static FirstFound As SpreadsheetGear.IRange = Nothing
        Static FirstHidden As SpreadsheetGear.IRange = Nothing
        Static SearchRange As SpreadsheetGear.IRange = Nothing
        Static MultipleSelection As Boolean = False
        Static dsearch As SpreadsheetGear.IRange = Nothing

        ' The captions switch to Next at once and go back to Search only when nothing is found or
        ' the search wraps.
        btnSearch.Text = My.Resources.General_Next
        BtnFindReplace.Text = My.Resources.General_Next
        If Not wbview Is Nothing Then
            ''commences a new search?
            If dsearch Is Nothing OrElse dsearch IsNot wbview.ActiveCell OrElse ReInitSearch = True Then
                ' The If above restarts when there is no previous hit, when the active cell is not
                ' the previous hit, or when Reinit was called since the last search.
                dsearch = Nothing
                FirstFound = Nothing
                FirstHidden = Nothing
                ' A selection made of several areas is not searched; the sub returns with the
                ' captions already set to Next.
                If wbview.RangeSelection.AreaCount > 1 Then
                    Exit Sub
                End If
                ' A block of several cells limits the search to that block. A single cell means
                ' the whole sheet is searched, starting after the active cell.
                If wbview.RangeSelection.CellCount > 1 Then
                    SearchRange = wbview.RangeSelection
                    MultipleSelection = True
                Else
                    SearchRange = wbview.ActiveWorksheet.Cells
                    MultipleSelection = False
                End If
            End If
        End If

        Try
            Settings.SearchByRows = rbByRows.Checked
            Settings.SearchTexts = rbText.Checked
            If Not wbview Is Nothing Then
                Do
                    ' The first pass starts after the active cell and later passes start after the
                    ' previous hit. Matching looks in formulas, uses the whole-word, row/column
                    ' order and case options, and always takes cmbText, even from the Replace tab.
                    dsearch = SearchRange.Find(cmbText.Text, If(dsearch Is Nothing, wbview.ActiveCell, dsearch), FindLookIn.Formulas,
                                      If(chkWholeWord.Checked, LookAt.Whole, LookAt.Part),
                                      If(rbByRows.Checked, SearchOrder.ByRows, SearchOrder.ByColumns), SearchDirection.Next, (chkMatch.Checked))
                    If dsearch Is Nothing Then
                        MsgBox(My.Resources.NoMatchingCellFound, MsgBoxStyle.Information, My.Resources.General_Information)
                        btnSearch.Text = My.Resources.General_Search
                        Exit Do
                    End If
                    ' Only a hit in a visible row and column is selected; a hidden hit loops on to
                    ' the next match. Example: B2 visible and B5 in a hidden row: the first click
                    ' selects B2; the next click finds B5, records it as FirstHidden, loops, finds
                    ' B2 again equal to FirstFound, and reports the end of the search.
                    If dsearch.EntireColumn.Hidden = False AndAlso dsearch.EntireRow.Hidden = False Then
                        FirstHidden = Nothing
                        If FirstFound Is Nothing Then
                            FirstFound = dsearch
                            If MultipleSelection = True Then
                                ' With a block selected, the whole block stays selected and only
                                ' the active cell moves to the hit, so the scope stays visible.
                                wbview.ActiveWorksheetWindowInfo.SetSelection(SearchRange, dsearch, 0)
                            Else
                                wbview.ActiveWorksheetWindowInfo.SetSelection(dsearch, dsearch, 0)
                            End If
                            Exit Do
                        ElseIf FirstFound.Address = dsearch.Address Then
                            MsgBox(My.Resources.EndOfSearchReached, MsgBoxStyle.Information, My.Resources.General_Information)
                            dsearch = Nothing
                            btnSearch.Text = My.Resources.General_Search
                            Exit Do
                        End If
                        ' Reached for each visible hit after the first one.
                        If MultipleSelection = True Then
                            wbview.ActiveWorksheetWindowInfo.SetSelection(SearchRange, dsearch, 0)
                        Else
                            wbview.ActiveWorksheetWindowInfo.SetSelection(dsearch, dsearch, 0)
                        End If
                        Exit Do
                    Else
                        ' FirstHidden is cleared at every visible hit, so meeting it again means a
                        ' full loop found only hidden matches.
                        If FirstHidden Is Nothing Then
                            FirstHidden = dsearch
                        ElseIf FirstHidden.Address = dsearch.Address Then
                            MsgBox(My.Resources.NoMatchingCellFound, MsgBoxStyle.Information, My.Resources.General_Information)
                            dsearch = Nothing
                            btnSearch.Text = My.Resources.General_Search
                            Exit Do
                        End If
                    End If
                Loop
            Else
                ' Without a workbook view, the search depends on the area code. Under "A"/"B",
                ' "C2" and "N" a False result from Search only ends the Select, so the outcome is
                ' the same either way; "O" does nothing.
                Select Case frmestimate.WhereAmI(False, False)
                    Case "A", "B"
                        Dim boq = frmestimate.clBoq
                        Dim searchData = New clBoq.SearchData
                        searchData.text = Me.cmbText.Text
                        searchData.OptionMatch = chkMatch.Checked
                        searchData.OptionWholeWord = chkWholeWord.Checked
                        searchData.ByColumns = rbByColumns.Checked
                        searchData.TextSearch = rbText.Checked
                        If Not boq.Search(searchData, False) Then
                            Exit Select
                        End If
                    Case "C2"
                        Dim clWbs = frmestimate.clWBSMinutes
                        Dim searchData = New clNomen.SearchData
                        searchData.text = Me.cmbText.Text
                        searchData.OptionMatch = chkMatch.Checked
                        searchData.OptionWholeWord = chkWholeWord.Checked
                        searchData.ByColumns = rbByColumns.Checked
                        searchData.TextSearch = rbText.Checked
                        If Not clWbs.Search(searchData, False) Then
                            Exit Select
                        End If
                    Case "M"
                        ' Only "M" uses GetSearchData, so the Replace-tab text, the column and the
                        ' user-field option apply here. The third argument is True when the call
                        ' comes from BtnReplace_Click with a Nothing sender.
                        Dim searchData As clMinutes.SearchData = GetSearchData()
                        If Not sender Is Nothing Then
                            clMinutes.Search(searchData, ReInitSearch, False, "")
                        Else
                            clMinutes.Search(searchData, ReInitSearch, True, "")
                        End If

                    Case "N"
                        Dim clnmncltr = frmestimate.clNomen
                        Dim searchData = New clNomen.SearchData
                        searchData.text = Me.cmbText.Text
                        searchData.OptionMatch = chkMatch.Checked
                        searchData.OptionWholeWord = chkWholeWord.Checked
                        searchData.ByColumns = rbByColumns.Checked
                        searchData.TextSearch = rbText.Checked
                        If Not clnmncltr.Search(searchData, False) Then
                            Exit Select
                        End If
                    Case "P2"
                        Dim clGantt = frmestimate.clGantt
                        Dim searchData = New clNomen.SearchData
                        searchData.text = Me.cmbText.Text
                        searchData.OptionMatch = chkMatch.Checked
                        searchData.OptionWholeWord = chkWholeWord.Checked
                        searchData.ByColumns = rbByColumns.Checked
                        searchData.TextSearch = rbText.Checked
                        clGantt.Search(searchData, False)
                    Case "O"
                End Select
            End If
            ' From now on clicks continue the current search. An exception skips this line, so the
            ' next click restarts.
            ReInitSearch = False
        Catch ex As Exception
            MyError(ex, True)
        End Try

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Settings is the estimate's shared settings object, so changes here reach frmestimate.MyAPI.
    ''' Replace picks the tab opened in Load, and a Nothing wbview sends searches to the estimate
    ''' area.
    ''' </summary>
    Friend Sub New(frmestimate As frmEstimate, Replace As Boolean, Optional wbview As WorkbookView = Nothing)
        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.frmestimate = frmestimate
        clMinutes = frmestimate.clMinutes
        Me.Replace = Replace

        Me.wbview = wbview
        Settings = frmestimate.MyAPI.MainSettings
        cmbText.Focus()
        cmbText.Select()

    End Sub


    ''' <summary>
    ''' Saves the options and the last texts each time the dialog closes. SearchColumnID is written
    ''' only when a column was chosen, so a stored column survives a session that had none.
    ''' </summary>
    Private Sub frmSearch_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Settings.SearchWholeEstimate = chkInEstimate.Checked
        Settings.SearchWholeWord = chkWholeWord.Checked
        Settings.SearchMatchCase = chkMatch.Checked
        Settings.SearchUserField = chkUserField.Checked
        If ColumnID <> "" Then Settings.SearchColumnID = ColumnID
        Settings.SearchLastText = cmbText.Text
        Settings.SearchLastReplace = cmbReplace.Text
        frmestimate.MyAPI.SaveQDVSettings(True)
    End Sub

    ''' <summary>
    ''' The order matters. Localize runs first because under "M" it copies the current column into
    ''' Settings.SearchColumnID, which the column loop below then matches to set ColumnID.
    ''' EnableDisableButtons needs varcols filled.
    ''' </summary>
    Private Sub frmSearch_Load(sender As Object, e As EventArgs) Handles Me.Load

        PanelNumbers.Visible = False
        Localize()

        ''Init options
        chkInEstimate.Checked = Settings.SearchWholeEstimate
        ''End Init options

        chkWholeWord.Checked = Settings.SearchWholeWord
        chkMatch.Checked = Settings.SearchMatchCase
        chkUserField.Checked = Settings.SearchUserField

        Select Case frmestimate.WhereAmI(False, False)
            Case "M"
                varcols = frmestimate.MatchingEstimate.GetColumnDefinitionMap()

                Dim items As New List(Of String)
                Dim CurrentColumn As String = ""
                For Each varcol In varcols.Values
                    ' Offers only columns that pass IsVisibleRelatedToProgress(False), have a
                    ' positive field position and have string, long-string or number format.
                    If varcol.IsVisibleRelatedToProgress(False) And varcol.PositionOfField > 0 Then
                        Select Case varcol.FieldFormat
                            Case FieldFormat.EString, FieldFormat.ELongString, FieldFormat.ENumber
                                items.Add(varcol.ShownName(""))
                                If Settings.SearchColumnID = varcol.ColumnId Then
                                    ColumnID = varcol.ColumnId
                                    CurrentColumn = varcol.ShownName("")
                                End If
                        End Select
                    End If
                Next

                ' The names are sorted before they are shown. Setting SelectedItem below raises
                ' cmbField_SelectedIndexChanged, which sets ColumnID again and reloads the
                ' drop-downs.
                items.Sort()

                cmbField.Items.AddRange(items.ToArray)
                If CurrentColumn <> "" Then cmbField.SelectedItem = CurrentColumn

            ' Outside "M" the dialog offers Find only: the field combo, the Replace tab and the
            ' current-task panel are hidden or removed.
            Case Else
                cmbField.Visible = False
                TabFind.TabPages.Remove(Tab2Replace)
                PanelCurrentTask.Visible = False

        End Select

        'if it a readonly column then replace pane is not available
        EnableDisableButtons()

        'LoadtexFromOnlyCurrentRow
        If ColumnID <> "" Then LoadDropDownsWithValidEntries()

        ' The radio buttons are restored after the buttons are set up; no shown handler reacts to
        ' their change.
        If Settings.SearchByRows = True Then
            rbByRows.Checked = True
        Else
            rbByColumns.Checked = True
        End If

        If Settings.SearchTexts = True Then
            rbText.Checked = True
        Else
            rbNumber.Checked = True
        End If

        ' Tab2Replace remains in the tab control only under code "M".
        If Replace = True Then
            TabFind.SelectedTab = Tab2Replace
        Else
            TabFind.SelectedTab = Tab1Find
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds all three combos. Under "M" with a column they list that column's valid entries;
    ''' otherwise they hold only the last saved texts. A saved text is selected again only if it is
    ''' in the list.
    ''' </summary>
    Private Sub LoadDropDownsWithValidEntries()

        Try
            cmbReplace.Items.Clear()
            cmbText.Items.Clear()
            cmbText2.Items.Clear()
            Dim validlist As List(Of String) = Nothing
            Select Case frmestimate.WhereAmI(False, False)
                Case "M"
                    validlist = clMinutes.GetValidEntries(ColumnID)
            End Select

            If Not validlist Is Nothing Then
                cmbReplace.Items.AddRange(validlist.ToArray)
                If cmbReplace.Items.Contains(Settings.SearchLastReplace) Then cmbReplace.SelectedItem = Settings.SearchLastReplace

                cmbText.Items.AddRange(validlist.ToArray)
                ' The colour entries go into cmbText only, after the valid entries, so neither
                ' cmbText2 nor cmbReplace offers them.
                AddColorsToSelection()
                If cmbText.Items.Contains(Settings.SearchLastText) Then cmbText.SelectedItem = Settings.SearchLastText

                cmbText2.Items.AddRange(validlist.ToArray)
                If cmbText2.Items.Contains(Settings.SearchLastText) Then cmbText2.SelectedItem = Settings.SearchLastText
            Else
                cmbReplace.Items.Add(Settings.SearchLastReplace)
                cmbReplace.SelectedItem = Settings.SearchLastReplace

                cmbText.Items.Add(Settings.SearchLastText)
                AddColorsToSelection()
                cmbText.SelectedItem = Settings.SearchLastText

                ' A bracketed last text is kept out of cmbText2, in line with cmbText_TextChanged,
                ' which blanks the replace box for bracketed text.
                If Settings.SearchLastText.StartsWith("[") AndAlso Settings.SearchLastText.EndsWith("]") Then
                Else
                    cmbText2.Items.Add(Settings.SearchLastText)
                    cmbText2.SelectedItem = Settings.SearchLastText
                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Only code "M" changes anything here. With a known column the Find buttons are on, replacing
    ''' needs AllowEntry = 1, and whole-word and case are off for number and price formats. Without
    ''' a column, Find works only for bracketed text and Replace is always off.
    ''' </summary>
    Private Sub EnableDisableButtons()

        Select Case frmestimate.WhereAmI(False, False)
            Case "M"
                If varcols.ContainsKey(ColumnID) Then
                    Dim varcol = varcols(ColumnID)
                    BtnFindReplace.Enabled = True
                    btnSearch.Enabled = True
                    If varcol.AllowEntry = 1 Then
                        BtnReplace.Enabled = True
                        BtnReplaceAll.Enabled = True
                    Else
                        BtnReplace.Enabled = False
                        BtnReplaceAll.Enabled = False
                    End If

                    Select Case varcol.FieldFormat
                        Case FieldFormat.ENumber, FieldFormat.EPrice
                            chkWholeWord.Enabled = False
                            chkMatch.Enabled = False
                        Case Else
                            chkWholeWord.Enabled = True
                            chkMatch.Enabled = True
                    End Select
                Else
                    If cmbText.Text.StartsWith("[") AndAlso cmbText.Text.EndsWith("]") Then
                        BtnFindReplace.Enabled = True
                        btnSearch.Enabled = True
                    Else
                        BtnFindReplace.Enabled = False
                        btnSearch.Enabled = False
                    End If
                    BtnReplace.Enabled = False
                    BtnReplaceAll.Enabled = False
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Sets the labels for each area code; other codes keep the designer text. Under "M" it also
    ''' names the user-field box, stores the current column into Settings so Load preselects it, and
    ''' disables the number and by-rows panels.
    ''' </summary>
    Private Sub Localize()

        Select Case frmestimate.WhereAmI(False, False)
            Case "A", "B"
                LblFind.Text = My.Resources.Search_FindInWBS
                LblFindReplace.Text = My.Resources.Search_FindAndReplaceInWBS
            Case "M"
                LblFind.Text = My.Resources.Search_FindInMinutes
                LblFindReplace.Text = My.Resources.Search_FindAndReplaceInMinutes
                chkUserField.Text = clMinutes.VarColsMinutes("UserDefinedField").ShownFieldNameL("")
                Dim CurrentColumn = clMinutes.GetCurrentColumnID()
                If CurrentColumn <> "" Then Settings.SearchColumnID = CurrentColumn
                PanelNumbers.Enabled = False
                Panelbyrows.Enabled = False
            Case "C2", "N", "P2"
                LblFind.Text = My.Resources.Search_FindInNomenclature
                LblFindReplace.Text = My.Resources.Search_FindAndReplaceInNomenclature
        End Select

    End Sub

    ''' <summary>
    ''' Adds the fixed colour entries to the text combo for codes "M", "C2", "N" and "P2".
    ''' </summary>
    Private Sub AddColorsToSelection()
        Select Case frmestimate.WhereAmI(False, False)
            Case "M", "C2", "N", "P2"
                cmbText.Items.Add(My.Resources.Minutes_Color_Blue)
                cmbText.Items.Add(My.Resources.Minutes_Color_Green)
                cmbText.Items.Add(My.Resources.Minutes_Color_Orange)
                cmbText.Items.Add(My.Resources.Minutes_Color_Pink)
                cmbText.Items.Add(My.Resources.Minutes_Color_Purple)
                cmbText.Items.Add(My.Resources.Minutes_Color_Red)
                cmbText.Items.Add(My.Resources.Minutes_Color_Yellow)
        End Select
    End Sub

    Private Sub cmbText_MouseClick(sender As Object, e As MouseEventArgs) Handles cmbText.MouseClick
        ' Clicking the box clears text that starts with "[", so the user types a new term rather
        ' than editing a bracketed entry.
        If Strings.Left(cmbText.Text, 1) = "[" Then cmbText.Text = ""
    End Sub

    ''' <summary>
    ''' Both hint labels are placed from btnInfo, even when the hover is on BtnInfoReplace: 3 px
    ''' left of the button and 6 px lower. Example: btnInfo at X=400 and a label 120 wide gives
    ''' X=277.
    ''' </summary>
    Private Sub btnInfo_MouseHover(sender As Object, e As EventArgs) Handles BtnInfoReplace.MouseHover, btnInfo.MouseHover
        Dim pos As New Point
        pos.X = btnInfo.Location.X - F3forContinue.Width - 3
        pos.Y = btnInfo.Location.Y + 6
        F3forContinue.Location = pos
        F3forContinue.Visible = True

        pos.X = btnInfo.Location.X - F3ForContinueReplace.Width - 3
        pos.Y = btnInfo.Location.Y + 6
        F3ForContinueReplace.Location = pos
        F3ForContinueReplace.Visible = True
    End Sub

    Private Sub btnInfo_MouseLeave(sender As Object, e As EventArgs) Handles BtnInfoReplace.MouseLeave, btnInfo.MouseLeave
        F3forContinue.Visible = False
        F3ForContinueReplace.Visible = False
    End Sub


    ''' <summary>
    ''' Finds the column by its shown name. If two columns share that name, each match runs the
    ''' reload and the last one wins.
    ''' </summary>
    Private Sub cmbField_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbField.SelectedIndexChanged
        For Each varcol In varcols.Values
            If varcol.ShownName("") = cmbField.SelectedItem Then
                ColumnID = varcol.ColumnId
                LoadDropDownsWithValidEntries()
                EnableDisableButtons()
                Reinit()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Under "M" it starts the Minutes search if needed and replaces the current match of cmbText2
    ''' with cmbReplace. On success it starts the search again, then calls btnSearch_Click with a
    ''' Nothing sender to move to the next match.
    ''' </summary>
    Private Sub BtnReplace_Click(sender As Object, e As EventArgs) Handles BtnReplace.Click
        Select Case frmestimate.WhereAmI(False, False)
            Case "M"
                If ReInitSearch = True Then
                    clMinutes.SearchInit(GetSearchData())
                End If
                If clMinutes.ReplaceText(cmbText2.Text, cmbReplace.Text) Then
                    clMinutes.SearchInit(GetSearchData())
                End If
                btnSearch_Click(Nothing, Nothing)
        End Select
    End Sub

    Private Sub BtnReplaceAll_Click(sender As Object, e As EventArgs) Handles BtnReplaceAll.Click
        Select Case frmestimate.WhereAmI(False, False)
            Case "M"
                If ReInitSearch = True Then
                    clMinutes.SearchInit(GetSearchData())
                End If
                ' ReInitSearch is not cleared here, so the next Find restarts.
                clMinutes.ReplaceAll(cmbText2.Text, cmbReplace.Text)
        End Select
    End Sub

    ''' <summary>
    ''' Any option change restarts the next search.
    ''' </summary>
    Private Sub chkMatch_CheckedChanged(sender As Object, e As EventArgs) Handles chkMatch.CheckedChanged
        Reinit()
    End Sub

    Private Sub chkWholeWord_CheckedChanged(sender As Object, e As EventArgs) Handles chkWholeWord.CheckedChanged
        Reinit()
    End Sub

    Private Sub chkInEstimate_CheckedChanged(sender As Object, e As EventArgs) Handles chkInEstimate.CheckedChanged
        Reinit()
    End Sub

    ''' <summary>
    ''' Keeps the two text boxes in step; bracketed text is not copied into the replace box. The
    ''' buttons are refreshed because bracketed text enables Find even without a column.
    ''' </summary>
    Private Sub cmbText_TextChanged(sender As Object, e As EventArgs) Handles cmbText.TextChanged
        If Not ChangeBusy Then
            ChangeBusy = True
            If cmbText.Text.StartsWith("[") AndAlso cmbText.Text.EndsWith("]") Then
                cmbText2.Text = ""
            Else
                cmbText2.Text = cmbText.Text
            End If
            Reinit()
            EnableDisableButtons()
            ChangeBusy = False
        End If
    End Sub

    Private Sub cmbText2_TextChanged(sender As Object, e As EventArgs) Handles cmbText2.TextChanged
        If Not ChangeBusy Then
            ChangeBusy = True
            ' This assignment raises cmbText_TextChanged, but ChangeBusy stops it, so
            ' EnableDisableButtons does not run on this path.
            cmbText.Text = cmbText2.Text
            Reinit()
            ChangeBusy = False
        End If
    End Sub

    ''' <summary>
    ''' Marks the next search as fresh and puts both captions back to Search, undoing the Next set
    ''' in btnSearch_Click.
    ''' </summary>
    Private Sub Reinit()
        ReInitSearch = True
        btnSearch.Text = My.Resources.General_Search
        BtnFindReplace.Text = My.Resources.General_Search
    End Sub

    Private Sub frmGlossary_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        ' F1 opens the find topic; Handled stops the default help handling.
        clHelp.GetHelp(Me, "Navigate_Minutes", "find")
        hlpevent.Handled = True
    End Sub

    Private Sub TabFind_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabFind.SelectedIndexChanged
        ' The tabs are compared by control name strings, so renaming them in the designer stops
        ' the focus change.
        If TabFind.SelectedTab.Name = "Tab1Find" Then
            cmbText.Focus()
            cmbText.Select()
        ElseIf TabFind.SelectedTab.Name = "Tab2Replace" Then
            cmbText2.Focus()
            cmbText2.Select()
        End If
    End Sub

End Class
End Namespace
