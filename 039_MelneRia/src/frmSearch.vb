' Implements a find-and-replace dialog over a SpreadsheetGear workbook view, searching the active
' sheet, one chosen column, every visible sheet in turn, or every set exposed by an IMultipleSets.
' Search reads the scope from cmbWithin and delegates to SearchInSheet, whose Static locals keep a
' cursor between clicks, so each click moves to the next hit and the pass ends when the first hit
' comes round again. The three reinit flags, set together by Reinit whenever the text or options
' change, make the next call start a fresh pass. Replace and Replace All rewrite the active cell
' directly or through the undo delegate passed to the constructor, then search onward. Options are
' restored from QDVSettingsMain on Load and written back on closing.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Windows.Forms
Imports QDAPI
Imports LorsaTro.Data


Public Class frmSearch
    Friend FindIn As String

    Private varcols As Dictionary(Of String, ColumnDefiner)
    Private ColumnID As String = ""
    ''' <summary>
    ''' When True, the next SearchInSheet call drops its Static cursor and rebuilds the range it
    ''' searches; it is set after each sheet or set that yields no hit, so the search restarts
    ''' there.
    ''' </summary>
    Private ReInitSearch As Boolean = True
    ''' <summary>
    ''' True until the first hit of a multi-set pass; Search reads it both to start a pass
    ''' (counters, column) and to choose between the "no match" and "end of search" messages.
    ''' </summary>
    Private ReinitSearchInSets As Boolean = True
    Private ReinitSearchInSheets As Boolean = True
    ''' <summary>
    ''' Column of the selection captured when a workbook or multi-set pass starts; in set mode each
    ''' new set gets this entire column selected again so the search stays in the same column.
    ''' </summary>
    Private ColumnForSearchInSets As Integer
    ''' <summary>
    ''' Chooses the opening tab and forces the look-in combobox to formulas on Load.
    ''' </summary>
    Private Replace As Boolean = False
    ''' <summary>
    ''' When False the Replace tab is removed on Load.
    ''' </summary>
    Private ReplaceAllowed As Boolean = True
    Private wbview As WorkbookView
    Private Settings As QDVSettingsMain
    Private MyAPI As Common
    Private LookInFormulas As Boolean
    ''' <summary>
    ''' When Nothing the all-sets checkbox is hidden and RangeselectionChanged does nothing.
    ''' </summary>
    Private MultipleSets As IMultipleSets = Nothing
    Private clundo As clUndoBase2
    ''' <summary>
    ''' Counters for the Replace All summary; a sheet or set is counted as changed when Search finds
    ''' a hit in the same call that entered it, so each one is counted once per pass.
    ''' </summary>
    Private HandledSets As Integer
    Private ChangedSets As Integer
    Private HandledSheets As Integer
    Private ChangedSheets As Integer
    ''' <summary>
    ''' Context code: "A" and "B" turn cmbWithin into a whole-sheet entry plus one entry per column,
    ''' "R" locks the scope on the Replace tab, and Localize picks labels from it.
    ''' </summary>
    Private WhereAmI As String
    ''' <summary>
    ''' Index of the sheet where the current workbook pass began; reaching it again ends the pass.
    ''' </summary>
    Private FirstSheet As Integer

    Private Enum WithinType
        Sheet
        Workbook
        Column
    End Enum

    ''' <summary>
    ''' Maps a cmbWithin item index to a worksheet column index; filled only in the "A" and "B"
    ''' contexts, the only ones where Column scope can be chosen.
    ''' </summary>
    Private WithinComboIndex2ColumnIndex As IDictionary(Of Integer, Integer)


    ''' <summary>
    ''' setCellFunctWithUndo may be Nothing, in which case replacements write the cell formula
    ''' directly; MyAPI must not be Nothing because Settings is read from it here.
    ''' </summary>
    Public Sub New(ByVal wbview As WorkbookView, ByVal Replace As Boolean, ByVal MyAPI As Common, ByVal ReplaceAllowed As Boolean, ByVal MultipleSets As IMultipleSets, clundo As clUndoBase2, setCellFunctWithUndo As UndoableSetCellValueFunc, Optional ByVal WhereAmI As String = "")

        ' Cet appel est requis par le concepteur.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.
        MyClass.Replace = Replace
        Me.wbview = wbview
        MyClass.MyAPI = MyAPI
        MyClass.ReplaceAllowed = ReplaceAllowed
        MyClass.MultipleSets = MultipleSets
        Me.clundo = clundo
        MyClass.setCellValueFunctWithUndo = setCellFunctWithUndo
        MyClass.WhereAmI = WhereAmI
        Settings = MyAPI.QDVModuleSettings
        cmbText.Focus()
        cmbText.Select()
    End Sub

    ''' <summary>
    ''' Get the first visible sheet
    ''' </summary>
    ''' <param name="StartingSheet"></param>
    ''' <returns>index of the first visible sheet</returns>
    ''' <remarks></remarks>
    Private Function GetFirstVisibleSheet(ByVal StartingSheet As Integer) As Integer
        ' Scans forward from StartingSheet for a visible sheet; from past FirstSheet it wraps to
        ' scan 0 up to FirstSheet, from before FirstSheet it scans only up to FirstSheet, and it
        ' falls back to FirstSheet, which ActivateNextSheet treats as the end of the pass.
        ' Example: four sheets, FirstSheet 1, start 2, sheets 2 and 3 hidden and sheet 0 visible
        ' gives 0; a start equal to FirstSheet returns FirstSheet at once.
        Dim i As Integer

        i = StartingSheet
        If StartingSheet > FirstSheet Then
            Do While i <= Me.wbview.ActiveWorkbook.Worksheets.Count - 1
                If Me.wbview.ActiveWorkbook.Worksheets(i).Visible = SpreadsheetGear.SheetVisibility.Visible Then
                    Return i
                End If
                i = i + 1
            Loop
            If FirstSheet > 0 Then
                i = 0
                Do While i <= FirstSheet
                    If Me.wbview.ActiveWorkbook.Worksheets(i).Visible = SpreadsheetGear.SheetVisibility.Visible Then
                        Return i
                    End If
                    i = i + 1
                Loop
            End If
        ElseIf StartingSheet < FirstSheet Then
            Do While i <= FirstSheet
                If Me.wbview.ActiveWorkbook.Worksheets(i).Visible = SpreadsheetGear.SheetVisibility.Visible Then
                    Return i
                End If
                i = i + 1
            Loop
        End If

        Return FirstSheet
    End Function

    ''' <summary>
    ''' Activate the next sheet
    ''' </summary>
    ''' <returns>end the monitoring of sheets if there is no more sheets to visit</returns>
    Private Function ActivateNextSheet() As Boolean
        Dim NextSheet As Integer = -1

        ' On the last sheet the scan restarts at index 0. Example: FirstSheet 0 and the active
        ' sheet is the last one, so GetFirstVisibleSheet(0) returns 0, sheet 0 is selected and
        ' False ends the pass.
        If wbview.ActiveWorksheet.Index = wbview.ActiveWorkbook.Worksheets.Count - 1 Then
            NextSheet = GetFirstVisibleSheet(0)
        Else
            NextSheet = GetFirstVisibleSheet(wbview.ActiveWorksheet.Index + 1)
        End If

        If NextSheet > -1 Then
            wbview.ActiveWorkbook.Worksheets(NextSheet).Select()
            ' The sheet reached is selected even when it is the starting one; False then tells
            ' Search the whole workbook has been visited.
            Return NextSheet <> FirstSheet
        Else
            Return False
        End If
    End Function

    Private Function Search(ByVal showMessages As Boolean, ByVal OnlyEditableCells As Boolean) As Boolean
        Select Case GetWithinComboboxSelection()
            Case WithinType.Workbook
                Dim addedsheet As Boolean = False ' added selected sheet
                ' Start of a new workbook pass: remember the starting sheet and column and reset
                ' the counters.
                If ReinitSearchInSheets Then
                    ColumnForSearchInSets = wbview.RangeSelection.Column
                    HandledSheets = 1
                    ChangedSheets = 0
                    addedsheet = True
                    FirstSheet = wbview.ActiveWorksheet.Index
                End If
#Disable Warning BC42105 ' La fonction ne retourne pas une valeur sur tous les chemins de code
                Do 
#Enable Warning BC42105 ' La fonction ne retourne pas une valeur sur tous les chemins de code
                    ' A hit returns at once with ReinitSearchInSheets cleared, so the next click
                    ' resumes on the same sheet; a miss forces SearchInSheet to rebuild its range
                    ' on the next sheet.
                    If SearchInSheet(False, OnlyEditableCells) Then
                        ReinitSearchInSheets = False
                        ' addedsheet is True only on the call that started the pass or on a sheet
                        ' just entered in this call, so ChangedSheets grows once per sheet.
                        If addedsheet Then
                            ChangedSheets += 1
                        End If
                        Return True
                    Else
                        ReInitSearch = True 'reinit sheet specific recherche
                    End If
                    If Not ActivateNextSheet() Then
                        Exit Do
                    End If
                    HandledSheets += 1
                    addedsheet = True
                Loop
                If showMessages Then
                    ' Still True means no sheet produced any hit in this pass, so "no match" is
                    ' shown instead of "end of search".
                    If ReinitSearchInSheets = True Then
                        MsgBox(My.Resources.NoMatchingCellFound, MsgBoxStyle.Information, My.Resources.General_Information)
                    Else
                        MsgBox(My.Resources.EndOfSearchReached, MsgBoxStyle.Information, My.Resources.General_Information)
                    End If
                End If
                ' Ends the pass so the next click starts again from the current sheet.
                Reinit()
                Return False
            Case WithinType.Sheet
                ' Multi-set searching needs both a set provider and the all-sets checkbox, which
                ' RangeselectionChanged enables only for qualifying selections.
                If MultipleSets IsNot Nothing AndAlso chkAllSets.Checked Then
                    Dim addedset As Boolean = False ' added selected set

                    'premiere recherche sur toutes les sets
                    If ReinitSearchInSets Then
                        ColumnForSearchInSets = wbview.RangeSelection.Column
                        HandledSets = 1
                        ChangedSets = 0
                        addedset = True
                        If MultipleSets IsNot Nothing Then
                            ' Called once per pass, before any GetNextSet call in this loop.
                            MultipleSets.MarkAsFirstSet()
                        End If
                    End If
#Disable Warning BC42105 ' La fonction ne retourne pas une valeur sur tous les chemins de code
                    Do 
#Enable Warning BC42105 ' La fonction ne retourne pas une valeur sur tous les chemins de code
                        If SearchInSheet(False, OnlyEditableCells) Then
                            ReinitSearchInSets = False
                            If addedset Then
                                ChangedSets += 1
                            End If
                            Return True
                        Else
                            ReInitSearch = True 'reinit sheet specific recherche
                        End If

                        'get next set
                        If Not MultipleSets.GetNextSet Then
                            Exit Do
                        Else
                            HandledSets += 1
                            addedset = True

                            ' After switching sets, show the first tab and select either the
                            ' captured column, so SearchInSheet searches only that selection, or
                            ' cell (0,0) when a Mnemonic filter applies, so the whole sheet is
                            ' searched.
                            wbview.ActiveTabIndex = 0
                            If Mnemonic = "" Then
                                wbview.RangeSelection = wbview.ActiveWorksheet.Cells(0, ColumnForSearchInSets).EntireColumn
                            Else
                                wbview.RangeSelection = wbview.ActiveWorksheet.Cells(0, 0)
                            End If
                        End If
                    Loop
                    If showMessages Then
                        If ReinitSearchInSets = True Then
                            MsgBox(My.Resources.NoMatchingCellFound, MsgBoxStyle.Information, My.Resources.General_Information)
                        Else
                            MsgBox(My.Resources.EndOfSearchReached, MsgBoxStyle.Information, My.Resources.General_Information)
                        End If
                    End If

                    Reinit()
                    Return False
                Else
                    ' Plain search limited to the active sheet or its multi-cell selection.
                    Return SearchInSheet(showMessages, OnlyEditableCells)
                End If
            Case WithinType.Column
                ' The Dictionary indexer throws if the selected combobox index has no mapped
                ' column, such as the whole-sheet entry at index 0, which
                ' GetWithinComboboxSelection never reports as Column.
                Dim column As Integer = WithinComboIndex2ColumnIndex(cmbWithin.SelectedIndex)
                Return SearchInColumn(showMessages, OnlyEditableCells, column)
        End Select
    End Function
    Private Function SearchInSheet(ByVal showMessages As Boolean, ByVal OnlyEditableCells As Boolean) As Boolean
        ' A column of -1 means the search is not limited to one column.
        Return SearchInSheet(showMessages, OnlyEditableCells, -1)
    End Function

    Private Function SearchInColumn(ByVal showMessages As Boolean, ByVal onlyEditableCells As Boolean, ByVal column As Integer) As Boolean
        Return SearchInSheet(showMessages, onlyEditableCells, column)
    End Function

    Private Function SearchInSheet(ByVal showMessages As Boolean, ByVal OnlyEditableCells As Boolean, ByVal restrictToColumn As Integer) As Boolean
        ' Static locals keep their values for this form between calls: FirstCell is the first
        ' accepted hit of the cycle, ProcessedCell the first rejected hit since the last accepted
        ' one, Range2Handle the range searched, curCell the last Find result, and HandleOneCell
        ' whether the multi-cell selection is kept while the hit is shown.
        Static FirstCell As IRange = Nothing
        Static ProcessedCell As IRange = Nothing
        Static Range2Handle As IRange = Nothing
        Static curCell As IRange = Nothing
        Static HandleOneCell As Boolean = False
        ' Paths that select a hit leave this True; every "no hit" path sets it to False.
        SearchInSheet = True
        btnSearch.Text = My.Resources.General_Next
        BtnFindReplace.Text = My.Resources.General_Next
        If wbview IsNot Nothing Then
            ' AndAlso binds tighter than OrElse, so the column test applies only when a column is
            ' given. The cursor restarts when none exists, when the user has moved the active cell
            ' away from the last hit, when the column changed, or when a reset was requested.
            If curCell Is Nothing OrElse curCell.Address <> wbview.ActiveCell.Address OrElse restrictToColumn > -1 AndAlso curCell.Column <> restrictToColumn OrElse ReInitSearch Then
                ReInitSearch = False
                curCell = Nothing
                FirstCell = Nothing
                ProcessedCell = Nothing
                If restrictToColumn > -1 Then 'find command is launched by pressing F7 / shift+F7 in a column
                    Range2Handle = wbview.ActiveWorksheet.Cells(0, restrictToColumn).EntireColumn
                    HandleOneCell = False
                Else
                    ' A selection made of several areas is not searched and gives False without a
                    ' message.
                    If wbview.RangeSelection.AreaCount > 1 Then
                        Return False
                        'si que une zone mais que une cellule est selectionnée => chercher dans toute la feuille
                    ElseIf wbview.RangeSelection.CellCount > 1 AndAlso GetWithinComboboxSelection() = WithinType.Sheet Then
                        Range2Handle = wbview.RangeSelection
                        HandleOneCell = True
                    Else
                        Range2Handle = wbview.ActiveWorksheet.Cells
                        HandleOneCell = False
                    End If
                End If
             End If
        End If

        Try
            ' The current options are saved into the settings on every search, not only when the
            ' form closes.
            Settings.SearchByRows = cmbSearch.SelectedIndex = 0
            Settings.SearchLookInFormulas = LookInFormulas
            Settings.SearchInSheet = GetWithinComboboxSelection() = WithinType.Sheet
            If wbview IsNot Nothing Then
#Disable Warning BC42105 ' La fonction ne retourne pas une valeur sur tous les chemins de code
                Do
#Enable Warning BC42105 ' La fonction ne retourne pas une valeur sur tous les chemins de code
                    Dim afterCell As IRange
                    ' Find starts after the previous hit; on a fresh cursor it starts after the
                    ' active cell if that lies inside the range, otherwise from the start of the
                    ' range.
                    If curCell IsNot Nothing Then
                        afterCell = curCell
                    Else
                        If Range2Handle.Intersect(wbview.ActiveCell) IsNot Nothing Then
                            afterCell = wbview.ActiveCell
                        Else
                            afterCell = Nothing
                        End If
                    End If

                    ' cmbLookIn index 0 means formulas and 1 values; cmbSearch index 0 means by
                    ' rows. The loop relies on Find cycling through the range, so coming back to
                    ' FirstCell marks a full cycle.
                    curCell = Range2Handle.Find(cmbText.Text, afterCell, If(cmbLookIn.SelectedIndex = 0, SpreadsheetGear.FindLookIn.Formulas, SpreadsheetGear.FindLookIn.Values), If(chkWholeWord.Checked, SpreadsheetGear.LookAt.Whole, SpreadsheetGear.LookAt.Part), If(cmbSearch.SelectedIndex = 0, SpreadsheetGear.SearchOrder.ByRows, SpreadsheetGear.SearchOrder.ByColumns), SpreadsheetGear.SearchDirection.Next, chkMatch.Checked)
                    ' No hit anywhere in the range; the message and Reinit happen only when the
                    ' caller asked for messages, because multi-sheet and Replace All callers
                    ' handle the end themselves.
                    If curCell Is Nothing Then 'la cellule n'existe pas dans le fichier
                        SearchInSheet = False
                        If showMessages Then
                            MsgBox(My.Resources.NoMatchingCellFound, MsgBoxStyle.Information, My.Resources.General_Information)
                            Reinit()
                        End If
                        Exit Try
                    End If

                    'check that the research is done in case when needed
                    Dim founditem As Boolean = True
                    ' With a Mnemonic set, only columns 18, 21, 24 and so on count, and only when
                    ' the cell two columns to the left holds the Mnemonic. Example: column 21
                    ' gives (21-16-2) Mod 3 = 0 and checks column 19; columns 16 and 17 give -2
                    ' and -1 and are rejected.
                    If Mnemonic <> "" Then
                        If curCell.Column < 16 _
                            OrElse (curCell.Column - 16 - 2) Mod 3 <> 0 _
                            OrElse wbview.ActiveWorksheet.Cells(curCell.Row, curCell.Column - 2).Text <> Mnemonic Then
                            founditem = False
                        End If
                    End If

                    'should wait the begining of the required sets for visible cell
                    If founditem AndAlso Not curCell.EntireColumn.Hidden AndAlso Not curCell.EntireRow.Hidden Then
                        ' OnlyEditableCells, passed as True by Replace All, rejects locked cells
                        ' on a protected sheet.
                        If Not OnlyEditableCells OrElse Not curCell.Locked OrElse Not curCell.Worksheet.ProtectContents Then
                            ProcessedCell = Nothing
                            ' The first accepted hit of a cycle is stored and selected;
                            ' SetSelection also makes the hit the active cell, which keeps the
                            ' restart test above from firing on the next click.
                            If FirstCell Is Nothing Then
                                FirstCell = curCell
                                If HandleOneCell Then
                                    wbview.ActiveWorksheetWindowInfo.SetSelection(Range2Handle, curCell, 0) 'replace select cmd
                                Else
                                    wbview.ActiveWorksheetWindowInfo.SetSelection(curCell, curCell, 0) 'replace select cmd
                                End If
                                Exit Try
                            ElseIf FirstCell.Address = curCell.Address Then
                                SearchInSheet = False
                                If showMessages Then
                                    MsgBox(My.Resources.EndOfSearchReached, MsgBoxStyle.Information, My.Resources.General_Information)
                                    Reinit()
                                End If
                                curCell = Nothing
                                Exit Function
                            Else
                                If HandleOneCell Then
                                    wbview.ActiveWorksheetWindowInfo.SetSelection(Range2Handle, curCell, 0) 'replace select cmd
                                Else
                                    wbview.ActiveWorksheetWindowInfo.SetSelection(curCell, curCell, 0) 'replace select cmd
                                End If
                                Exit Try
                            End If
                        End If
                    End If
                    ' Rejected hits are tracked so that when Find comes back to the first rejected
                    ' cell without any accepted hit in between, the loop stops instead of cycling
                    ' forever.
                    If ProcessedCell Is Nothing Then
                        ProcessedCell = curCell
                    ElseIf ProcessedCell.Address = curCell.Address Then
                        Exit Do
                    End If
                Loop
                ' Reached only when every hit in the range was rejected.
                SearchInSheet = False
                If showMessages Then
                    MsgBox(My.Resources.NoMatchingCellFound, MsgBoxStyle.Information, My.Resources.General_Information)
                    Reinit()
                End If
                curCell = Nothing
            End If
        Catch ex As Exception
            ' Exceptions are reported through Utility.MyError instead of escaping to the click
            ' handler.
            Utility.MyError(ex, True)
        End Try
    End Function

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click, BtnFindReplace.Click
        Try
            ' ActionBusy makes RangeselectionChanged ignore the selection changes the search
            ' itself makes.
            ActionBusy = True
            Search(True, False)
        Finally
            ActionBusy = False
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    Private Sub frmSearch_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Saves the options and the last find and replace texts, then writes the settings through
        ' MyAPI.
        Settings.SearchWholeWord = chkWholeWord.Checked
        Settings.SearchMatchCase = chkMatch.Checked
        Settings.SearchUserField = chkUserField.Checked
        Settings.SearchLastText = cmbText.Text
        Settings.SearchLastReplace = cmbReplace.Text
        MyAPI.SaveQDVSettings(True)
    End Sub

    ''' <summary>
    ''' Localize runs first because it depends only on WhereAmI. LookInFormulas is read from the
    ''' settings before cmbLookIn is set, because that combobox's change handler writes
    ''' LookInFormulas back. RangeselectionChanged runs last because it reads the scope chosen in
    ''' cmbWithin.
    ''' </summary>
    Private Sub frmSearch_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Localize()
        chkWholeWord.Checked = Settings.SearchWholeWord
        chkMatch.Checked = Settings.SearchMatchCase
        chkUserField.Checked = Settings.SearchUserField
        If ReplaceAllowed = False Then
            TabFind.TabPages.Remove(Tab2Replace)
        End If

        If MultipleSets Is Nothing Then
            chkAllSets.Visible = False
        End If

        If Settings.SearchByRows Then
            cmbSearch.SelectedIndex = 0
        Else
            cmbSearch.SelectedIndex = 1
        End If
        LookInFormulas = Settings.SearchLookInFormulas
        ' Replacement always starts in formulas; the saved choice applies only to plain Find.
        If Replace Then
            cmbLookIn.SelectedIndex = 0
        Else
            If LookInFormulas Then
                cmbLookIn.SelectedIndex = 0
            Else
                cmbLookIn.SelectedIndex = 1
            End If
        End If
        InitializeWithinCombobox()
        UpdateWithinCombobox()

        If Replace Then
            TabFind.SelectedTab = Tab2Replace
        Else
            TabFind.SelectedTab = Tab1Find
        End If

        RangeselectionChanged()
    End Sub

    ''' <summary>
    ''' In the "A" and "B" contexts the second item is removed, the first is shown in angle brackets
    ''' as the whole-sheet entry, and one item is appended per visible used column, labelled from
    ''' the merged header cell and the cell under it (rows 0 and 1 for "A", rows 10 and 11 for "B").
    ''' </summary>
    Private Sub InitializeWithinCombobox()
        Select Case WhereAmI
            Case "A", "B"
                cmbWithin.Items.RemoveAt(1)
                cmbWithin.Items(0) = String.Format("<{0}>", cmbWithin.Items(0))
        
                If wbview IsNot Nothing Then
                    WithinComboIndex2ColumnIndex = New Dictionary(Of Integer, Integer)

                    Dim lastusedcolumnindex As Integer = -1
                    Dim ContainingColumnIndex As Integer = -1

                    With wbview.ActiveWorksheet.UsedRange
                        For i As Integer = .Column To .Column + .ColumnCount - 1
                            If Not .Cells(0, i).EntireColumn.Hidden Then
                                Dim label As String
                                Dim id As Integer
                                Select Case WhereAmI
                                    Case "A"
                                        label = .Cells(0, i).MergeArea.Cells(0, 0).Text
                                        If Not String.IsNullOrEmpty(.Cells(1, i).Text) Then
                                            label &= " / " & .Cells(1, i).Text
                                        End If
                                        id = i
                                    Case Else
                                        label = .Cells(10, i).MergeArea.Cells(0, 0).Text
                                        If Not String.IsNullOrEmpty(.Cells(11, i).Text) Then
                                            label &= " / " & .Cells(11, i).Text
                                        End If
                                        ' For "B" the id comes from row 1 of the column; for "A"
                                        ' it is the column index itself, so column 1 has id 1.
                                        id = CInt(.Cells(1, i).Value)
                                End Select

                                Dim comboindex As Integer = cmbWithin.Items.Add(label)
                                WithinComboIndex2ColumnIndex.Add(comboindex, i)

                                If i = wbview.ActiveCell.Column Then
                                    ContainingColumnIndex = comboindex
                                End If

                                If id = 1 Then
                                    lastusedcolumnindex = comboindex
                                End If
                            End If
                        Next
                    End With
                    ' Preselects the column holding the active cell, else the column whose id is
                    ' 1, else the whole-sheet entry.
                    If ContainingColumnIndex > -1 Then
                        cmbWithin.SelectedIndex = ContainingColumnIndex
                    ElseIf lastusedcolumnindex > -1 Then
                        cmbWithin.SelectedIndex = lastusedcolumnindex
                    Else
                        cmbWithin.SelectedIndex = 0
                    End If
                End If
            Case Else
                ' Elsewhere index 0 means this sheet and index 1 the whole workbook, restored from
                ' the saved choice.
                If Settings.SearchInSheet Then
                    cmbWithin.SelectedIndex = 0
                Else
                    cmbWithin.SelectedIndex = 1
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Does nothing for "A" and "B"; otherwise forces sheet scope when the workbook hides its sheet
    ''' tabs, and on the Replace tab in the "R" context.
    ''' </summary>
    Private Sub UpdateWithinCombobox()
        Select Case WhereAmI
            Case "A", "B"

            Case Else
                If wbview.ActiveWorkbook.WindowInfo.DisplayWorkbookTabs = False Then
                    cmbWithin.SelectedIndex = 0
                    cmbWithin.Enabled = False
                Else
                    cmbWithin.Enabled = True
                End If
                If WhereAmI = "R" AndAlso TabFind.SelectedTab Is Tab2Replace Then
                    cmbWithin.SelectedIndex = 0
                    cmbWithin.Enabled = False
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Item indexes depend on the context: for "A" and "B" index 0 is the whole sheet and any other
    ''' index a column; elsewhere index 1 is the workbook and any other index the sheet.
    ''' </summary>
    Private Function GetWithinComboboxSelection() As WithinType
        Select Case WhereAmI
            Case "A", "B"
                If cmbWithin.SelectedIndex = 0 Then
                    Return WithinType.Sheet
                Else
                    Return WithinType.Column
                End If
            Case Else
                If cmbWithin.SelectedIndex = 1 Then
                    Return WithinType.Workbook
                Else
                    Return WithinType.Sheet
                End If

        End Select
    End Function
    ''' <summary>
    ''' Contexts not listed, including "R", keep the labels set in the designer.
    ''' </summary>
    Private Sub Localize()
        Select Case WhereAmI
            Case "A", "B"
                LblFind.Text = My.Resources.Search_FindInWBS
                LblFindReplace.Text = My.Resources.Search_FindAndReplaceInWBS
            Case "N", "C2", "P2"
                LblFind.Text = My.Resources.Search_FindInNomenclature
                LblFindReplace.Text = My.Resources.Search_FindAndReplaceInNomenclature
            Case "R"
        End Select
    End Sub
    Private Sub cmbText_MouseClick(sender As Object, e As MouseEventArgs) Handles cmbText.MouseClick
        ' Clicking clears the text only when it starts with "[".
        If Strings.Left(cmbText.Text, 1) = "[" Then
            cmbText.Text = ""
        End If

    End Sub


    Private Sub BtnReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnReplace.Click
        Try
            ActionBusy = True
            If wbview.ActiveCell IsNot Nothing Then
                ' A locked cell on a protected sheet is left unchanged with a warning, but the
                ' search still moves to the next hit.
                If wbview.ActiveCell.Locked AndAlso wbview.ActiveCell.Worksheet.ProtectContents = True Then
                    MsgBox(My.Resources.CannotReplaceCell, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Resources.General_Warning)
                Else
                    ReplaceText(cmbText.Text, cmbReplace.Text)
                End If
            End If
            Search(True, False)
        Finally
            ActionBusy = False
        End Try
    End Sub

    Private ReadOnly setCellValueFunctWithUndo As UndoableSetCellValueFunc = Nothing

    ''' <summary>
    ''' Called with the cell's row, column and new text; useUndo is True for a single replacement
    ''' and False inside Replace All.
    ''' </summary>
    Public Delegate Sub UndoableSetCellValueFunc(row As Integer, column As Integer, value As String, useUndo As Boolean)
    ''' <summary>
    ''' The replacement reads cmbText and cmbReplace. Without the delegate the undo stack is reset
    ''' and the formula is always rewritten; with it the cell text is used when looking in values,
    ''' and the delegate is called only if the text actually changes.
    ''' </summary>
    Public Sub ReplaceText(ByVal oldtext As String, ByVal newtext As String)
        If setCellValueFunctWithUndo Is Nothing Then
            If clundo IsNot Nothing Then
                clundo.InitUndoStack()
            End If
            wbview.ActiveCell.Formula = MyReplace(wbview.ActiveCell.Formula, cmbText.Text, cmbReplace.Text)
        Else
            Dim oldformula As String = wbview.ActiveCell.Formula
            If cmbLookIn.SelectedIndex = 1 Then
                oldformula = wbview.ActiveCell.Text
            End If
            Dim newformula = MyReplace(oldformula, cmbText.Text, cmbReplace.Text)

            If oldformula <> newformula Then
                setCellValueFunctWithUndo.Invoke(wbview.ActiveCell.Row, wbview.ActiveCell.Column, newformula, True)
            End If
        End If
    End Sub

    Private Function MyReplace(ByVal expression As String, ByVal find As String, ByVal replacement As String) As String
        ' An empty cell with an empty search text receives the replacement whole. With Match Case
        ' the .NET String.Replace replaces every exact occurrence, e.g. "B25+B25" with "B25" to
        ' "C30" gives "C30+C30"; otherwise CommonFunctions.ReplaceString is used with a
        ' culture-aware ignore-case comparison.
        If expression = "" AndAlso find = "" Then
            Return replacement
        ElseIf chkMatch.Checked Then
            Return expression.Replace(find, replacement)
        Else
            Return CommonFunctions.ReplaceString(expression, find, replacement, StringComparison.CurrentCultureIgnoreCase)
        End If
    End Function

    Private Sub BtnReplaceAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnReplaceAll.Click
        Dim NbChanged As Integer
        Dim nbSkipped As Integer
        Try
            Me.ActionBusy = True
            Select Case GetWithinComboboxSelection()
                Case WithinType.Workbook
                    ' Each scope asks for its own confirmation; answering No leaves the workbook
                    ' untouched.
                    If (MsgBox(String.Format(My.Resources.AdaptationsInWorkbook, vbCrLf), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.General_Confirmation, MsgBoxResult.Yes)) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                Case Else
                    If chkAllSets.Checked Then
                        If (MsgBox(String.Format(My.Resources.AdaptationsInAllSets, vbCrLf), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.General_Confirmation, MsgBoxResult.Yes)) = MsgBoxResult.No Then
                            Exit Sub
                        End If
                    Else
                        If (MsgBox(String.Format(My.Resources.AdaptationsInWorksheet, vbCrLf), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.General_Confirmation, MsgBoxResult.Yes)) = MsgBoxResult.No Then
                            Exit Sub
                        End If
                    End If
            End Select

            ' One undo stack reset covers the whole batch, and the delegate is then called with
            ' useUndo False.
            If clundo IsNot Nothing Then
                clundo.InitUndoStack()
            End If
            ' Starts a fresh pass so the loop covers the whole scope from the current position.
            Reinit()
            ' Search(False, True) shows no messages and returns only editable cells; the loop ends
            ' when Find finds no further match or comes back to the first hit of the pass, so a
            ' replacement that still contains the search text cannot loop forever.
            Do While Search(False, True)
                If wbview.ActiveCell IsNot Nothing Then
                    If wbview.ActiveCell.Locked AndAlso wbview.ActiveCell.Worksheet.ProtectContents = True Then
                        nbSkipped += 1
                        Continue Do
                    End If

                    Dim oldformula As String = wbview.ActiveCell.Formula
                    ' cmbLookIn index 1 means values, so the displayed text is replaced instead of
                    ' the formula.
                    If cmbLookIn.SelectedIndex = 1 Then
                        oldformula = wbview.ActiveCell.Text
                    End If

                    Dim newformula = MyReplace(oldformula, cmbText.Text, cmbReplace.Text)
                    If oldformula <> newformula Then
                        If (setCellValueFunctWithUndo IsNot Nothing) Then
                            setCellValueFunctWithUndo.Invoke(wbview.ActiveCell.Row, wbview.ActiveCell.Column, newformula, False)
                        Else
                            wbview.ActiveCell.Formula = newformula
                        End If
                        NbChanged += 1
                    End If
                End If
            Loop
            ' The summary uses the sheet or set counters kept by Search during the pass.
            If (GetWithinComboboxSelection() = WithinType.Workbook) Then
                MsgBox(My.Resources.ControlledSheets & " " & HandledSheets & vbCrLf & My.Resources.ChangedSheets & " " & ChangedSheets & vbCrLf & My.Resources.ModifiedCells & " " & NbChanged, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, My.Resources.General_Information)
            ElseIf chkAllSets.Checked Then
                MsgBox(My.Resources.ControlledSets & " " & HandledSets & vbCrLf & My.Resources.ChangedSets & " " & ChangedSets & vbCrLf & My.Resources.ModifiedCells & " " & NbChanged, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, My.Resources.General_Information)
            Else
                MsgBox(My.Resources.ModifiedCells & " " & NbChanged, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, My.Resources.General_Information)
            End If

            Reinit()

            If NbChanged > 0 Then
                ' Flags as needing a save the open estimate whose WBS workbook is the one being
                ' edited, and only when at least one cell changed.
                Dim est As Estimate = MyAPI.GetAllOpenedEstimates().FirstOrDefault(Function(_est) _est.WBSWorkbook Is wbview.ActiveWorkbook)
                If est IsNot Nothing Then
                    est.MustBeSaved = True
                End If
            End If

        Finally
            Me.ActionBusy = False
        End Try

    End Sub

    Private Sub chkMatch_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMatch.CheckedChanged
        ' A changed find option invalidates the cursor, so the next search restarts.
        Reinit()
    End Sub

    Private Sub chkWholeWord_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWholeWord.CheckedChanged
        Reinit()
    End Sub
    Private Sub chkInEstimate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Reinit()
    End Sub

    ''' <summary>
    ''' Guards the two find-text boxes, one per tab, from echoing each other's TextChanged events
    ''' endlessly.
    ''' </summary>
    Private ChangeBusy As Boolean = False
    Private Sub cmbText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbText.TextChanged
        If ChangeBusy = False Then
            ChangeBusy = True
            cmbText2.Text = cmbText.Text
            Reinit()
            ChangeBusy = False
        End If
    End Sub

    Private Sub cmbText2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbText2.TextChanged
        If ChangeBusy = False Then
            ChangeBusy = True
            cmbText.Text = cmbText2.Text
            Reinit()
            ChangeBusy = False
        End If
    End Sub

    ''' <summary>
    ''' SearchInSheet sets the buttons to "Next"; resetting the caption here shows the user the next
    ''' click starts a new search.
    ''' </summary>
    Private Sub Reinit()
        ReInitSearch = True
        ReinitSearchInSets = True
        ReinitSearchInSheets = True
        btnSearch.Text = My.Resources.General_Search
        BtnFindReplace.Text = My.Resources.General_Search
    End Sub


    Private Sub cmbLookIn_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLookIn.SelectedIndexChanged
        ' Only the Find tab choice is remembered; the Replace tab forces formulas, and switching
        ' back restores the remembered choice.
        If TabFind.SelectedTab Is Tab1Find Then
            LookInFormulas = (cmbLookIn.SelectedIndex = 0)
        End If
    End Sub

    Private Sub TabFind_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabFind.SelectedIndexChanged
        If TabFind.SelectedTab Is Tab1Find Then
            If LookInFormulas Then
                cmbLookIn.SelectedIndex = 0
            Else
                cmbLookIn.SelectedIndex = 1
            End If
        Else
            cmbLookIn.SelectedIndex = 0
        End If
        UpdateWithinCombobox()
    End Sub

    Dim ActionBusy As Boolean = False
    ''' <summary>
    ''' Non-empty only when a single qualifying cell is selected; it then restricts hits to matching
    ''' columns and changes how each new set is selected.
    ''' </summary>
    Dim Mnemonic As String = ""
    Dim Value As Object = Nothing
    ''' <summary>
    ''' Enables the all-sets option only on the first tab in sheet scope: a single entire column
    ''' between 1 and 7 searches that column in every set; a single cell in column 18, 21, 24 and so
    ''' on whose cell two columns left has text sets the Mnemonic and copies the cell value into the
    ''' search box. Example: column 18 gives (18-16-2) Mod 3 = 0 and reads column 16.
    ''' </summary>
    Friend Sub RangeselectionChanged()
        If ActionBusy = False AndAlso MultipleSets IsNot Nothing Then
            ' Reset first, so moving to a selection that does not qualify turns the all-sets
            ' option off.
            chkAllSets.Enabled = False
            chkAllSets.Checked = False
            Mnemonic = ""
            If GetWithinComboboxSelection() = WithinType.Sheet Then
                If wbview.ActiveTabIndex = 0 AndAlso wbview.RangeSelection.IsEntireColumns AndAlso wbview.RangeSelection.ColumnCount = 1 AndAlso wbview.RangeSelection.Column >= 1 AndAlso wbview.RangeSelection.Column <= 7 Then
                    chkAllSets.Enabled = True
                    chkAllSets.Text = My.Resources.InColumnOfAllSets
                ElseIf wbview.ActiveTabIndex = 0 AndAlso wbview.RangeSelection.CellCount = 1 Then
                    Dim indexele As Integer = wbview.RangeSelection.Column
                    Value = wbview.ActiveCell.Value
                    If indexele > 16 Then
                        If (indexele - 16 - 2) Mod 3 = 0 Then
                            Mnemonic = wbview.ActiveWorksheet.Cells(wbview.ActiveCell.Row, indexele - 2).Text
                            If Mnemonic <> "" Then
                                chkAllSets.Enabled = True
                                chkAllSets.Text = My.Resources.ApplyToAllSets
                                cmbText.Text = If(Value Is Nothing, "", Value.ToString)
                                cmbWithin.SelectedIndex = 0
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub cmbWithin_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbWithin.SelectedIndexChanged
        ' Changing the scope re-evaluates whether the all-sets option applies.
        RangeselectionChanged()
    End Sub

    Private Sub frmGlossary_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        ' Marks the help request handled so it is not passed on to the parent.
        clHelp.GetHelp(Me, "Navigate_WBS", "find")
        hlpevent.Handled = True
    End Sub
End Class
