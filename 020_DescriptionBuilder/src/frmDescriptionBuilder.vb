' Builds a multi-language description by letting the user drill down through a hierarchy of
' phrases stored in the first worksheet of a spreadsheet, appending each chosen phrase with its
' cell font to one rich text box per language. Loading waits for a one-shot timer that maps the
' header columns, creates a tab and rich text box for each "LANG:" column, and fills the first
' list with top-level rows. Double-clicking an item in list N appends that row's text in every
' language and fills list N+1 with the rows whose #Parent equals the chosen row. The result leaves
' the form by drag and drop, either as a dictionary of language code to text or as the bytes of a
' .docx with one bookmarked paragraph per language.
Imports System.IO
Imports Elegant.Ui
Imports SpreadsheetGear
Imports LorsaTro.Common
Imports System.Text

Public Class frmDescriptionBuilder

    ''' <summary>
    ''' Zero-based column indexes found in header row 0; -1 means the header was not found, and the
    ''' timer tick rejects the file if any of these is still -1.
    ''' </summary>
    Dim ColumnNumber As Integer = -1
    Dim ColumnParentNumber As Integer = -1
    Dim ColumnSortingOrder As Integer = -1
    Dim ColumnCharToInsertFirst As Integer = -1
    ''' <summary>
    ''' Maps a language ordinal (its LanguageBox, tab and rich text box position) to a worksheet
    ''' column; unused slots hold -1 after the timer tick resets them.
    ''' </summary>
    Dim ColumnsLanguages(255) As Integer
    Dim Panels(6) As Elegant.Ui.Panel
    ''' <summary>
    ''' For each list level 0..9, the parent row that list was last filled from, or -1 once a
    ''' shallower selection has made it stale; a language change refills only the levels that are 0
    ''' or more.
    ''' </summary>
    Dim SelectedIndexes(9) As Integer
    Dim MyWorkbook As IWorkbook = Nothing
    Dim MyWorksheet As IWorksheet = Nothing
    ''' <summary>
    ''' Value-level view of the same worksheet; the code treats a Nothing entry as an empty cell.
    ''' </summary>
    Dim WorksheetValues As SpreadsheetGear.Advanced.Cells.IValues = Nothing
    ''' <summary>
    ''' Ordinal of the last language column found, so language loops run from 0 To MaxIndexLanguage.
    ''' </summary>
    Dim MaxIndexLanguage As Integer = 0
    ''' <summary>
    ''' Set only after the first list is filled, so language changes raised during loading do
    ''' nothing.
    ''' </summary>
    Dim FormIsLoaded As Boolean = False
    ''' <summary>
    ''' One rich text box per language, created at load time; its ten slots also cap how many LANG:
    ''' columns are accepted.
    ''' </summary>
    Dim RichTextBoxes(9) As System.Windows.Forms.RichTextBox
    ''' <summary>
    ''' Same ordinal-to-column mapping as ColumnsLanguages, but sized exactly to the languages
    ''' found, so its Length is the language count.
    ''' </summary>
    Dim LangColumnPositions() As Integer
    ''' <summary>
    ''' Joined to FileName with no separator when the workbook is opened, so it must end with a path
    ''' separator, e.g. "C:\Data\" + "desc.xlsx".
    ''' </summary>
    Dim FullPath As String = ""
    Dim FileName As String = ""

    ''' <summary>
    ''' Only sets titles and starts the timer; the workbook is read on the first tick, 100 ms later,
    ''' so the form can appear before the file is parsed.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'GemBox licensing
        GemBox.Document.ComponentInfo.SetLicense("XXXX-XXXX-XXXX-XXXX")

        NavigationBarGroup1.Title = My.Resources.Level + " 1"
        NavigationBarGroup2.Title = My.Resources.Level + " 2"
        NavigationBarGroup3.Title = My.Resources.Level + " 3"
        NavigationBarGroup4.Title = My.Resources.Level + " 4"
        NavigationBarGroup5.Title = My.Resources.Level + " 5"
        NavigationBarGroup6.Title = My.Resources.Level + " 6"
        NavigationBarGroup7.Title = My.Resources.Level + " 7"
        NavigationBarGroup8.Title = My.Resources.Level + " 8"
        NavigationBarGroup9.Title = My.Resources.Level + " 9"
        NavigationBarGroup10.Title = My.Resources.Level + " 10"

        Timer1.Interval = 100
        Timer1.Enabled = True

    End Sub

    ''' <summary>
    ''' Runs once: it disables itself before doing the loading work, so the workbook is opened a
    ''' single time.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim TextCell As String
        Dim ItemsInTab As Integer
        Dim CellText As String
        Dim MyString As String

        Timer1.Enabled = False

        'Open the file and get the worksheet
        Dim workbook As IWorkbook = Factory.GetWorkbook(FullPath + FileName)
        ' Only the first worksheet is read; row 0 holds the column headers and data rows follow.
        MyWorksheet = workbook.Worksheets(0)

        WorksheetValues = MyWorksheet

        ' Resetting to -1 lets the check below detect that no language column exists at ordinal 0.
        For I = 0 To 255
            ColumnsLanguages(I) = -1
        Next

        'Clear the listbox
        LanguageBox.Items.Clear()

        'Get source columns
        ItemsInTab = 0
        ' Scans the first 256 header cells. Matching ignores case, and for each fixed column the
        ' leftmost match wins.
        For J = 0 To 255
            'Get column title
            TextCell = MyWorksheet.Cells(0, J).Value
            If TextCell = "" Then Continue For
            MyString = TextCell.ToUpper()
            Select Case MyString
                Case "#".ToUpper()
                    'Column #
                    If ColumnNumber = -1 Then ColumnNumber = J
                Case "#Parent".ToUpper()
                    'Column #Parent
                    If ColumnParentNumber = -1 Then ColumnParentNumber = J
                Case "Sorting Order".ToUpper()
                    'Column Sorting Order
                    If ColumnSortingOrder = -1 Then ColumnSortingOrder = J
                Case "Character to insert first".ToUpper()
                    'Column Character to insert first
                    If ColumnCharToInsertFirst = -1 Then ColumnCharToInsertFirst = J
                Case Else
                    ' A header such as "Lang:fr-FR" (longer than five characters, prefix compared
                    ' without case) becomes language "FR-FR". Language columns past the tenth are
                    ' ignored because there are only ten rich text boxes.
                    If Len(TextCell) > 5 AndAlso Strings.Left(TextCell, 5).ToUpper() = "LANG:".ToUpper() AndAlso
                        ItemsInTab < RichTextBoxes.Length Then
                        'Column Lang
                        CellText = Mid(TextCell, 6).ToUpper()
                        LanguageBox.Items.Add(CellText)
                        TabControl1.TabPages.Add(CellText)
                        ' The new box fills the tab page that was just added and is named with the
                        ' upper-case language code.
                        RichTextBoxes(ItemsInTab) = New System.Windows.Forms.RichTextBox
                        RichTextBoxes(ItemsInTab).Name = CellText
                        RichTextBoxes(ItemsInTab).Parent = TabControl1.TabPages(TabControl1.TabPages.Count - 1)
                        RichTextBoxes(ItemsInTab).Top = 0
                        RichTextBoxes(ItemsInTab).Left = 0
                        RichTextBoxes(ItemsInTab).Width = TabControl1.TabPages(TabControl1.TabPages.Count - 1).Width
                        RichTextBoxes(ItemsInTab).Height = TabControl1.TabPages(TabControl1.TabPages.Count - 1).Height
                        ' The same column goes into both language maps, so ordinal ItemsInTab
                        ' matches the LanguageBox item, the tab and the rich text box index.
                        ColumnsLanguages(ItemsInTab) = J
                        ReDim Preserve LangColumnPositions(ItemsInTab)
                        LangColumnPositions(ItemsInTab) = J
                        MaxIndexLanguage = ItemsInTab
                        ItemsInTab += 1
                    End If
            End Select
        Next
        ' If the #, #Parent, Sorting Order or Character to insert first column is missing, or
        ' there is no language column at all, the form warns and closes.
        If ColumnNumber = -1 Or ColumnParentNumber = -1 Or
            ColumnSortingOrder = -1 Or ColumnsLanguages(0) = -1 Or ColumnCharToInsertFirst = -1 Then
            QDAPI.Common.MsgBox(My.Resources.ExcelWronglyDefined, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            Me.Dispose()
            Exit Sub
        End If
        ' Selecting the first language raises SelectedIndexChanged while FormIsLoaded is still
        ' False, so the first list is filled explicitly here with parent 0.
        LanguageBox.SelectedIndex = 0
        PopulateListBox(ListBox1, 0, 0)
        FormIsLoaded = True
    End Sub

    ''' <summary>
    ''' Fills ListBoxGiven with the rows whose #Parent equals ItemGiven, labelled in the current
    ''' language and ordered by Sorting Order. ItemGiven is the zero-based row index of the chosen
    ''' parent, or 0 for the top level; ListBoxIndex is the level 0..9 being filled. Unless
    ''' DontClearLists is True, every deeper level is marked -1 so that a language change will not
    ''' refill lists left from an older selection.
    ''' </summary>
    Private Sub PopulateListBox(ListBoxGiven As ListBox, ItemGiven As Integer, ListBoxIndex As Integer,
                                Optional DontClearLists As Boolean = False)
        Dim Count As Integer
        Dim ParentLine As Integer
        Dim Keys As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
        Dim ArrayOfKeys() As String
        Dim DictionaryData As KeyValuePair(Of Integer, String)
        Dim CurrLanguage As Integer
        ' Base for the synthetic sort keys given to rows with no sorting order or a repeated one,
        ' which places them after ordinary sort values and in row order.
        Dim MaxInteger As Integer = 10000
        Dim IsEmpty As Boolean
        Dim Index As Integer
        Dim LangSeparatorValue As Integer
        Dim LangLoopIndex As Integer
        Dim Key As String
        Dim CellText As String

        ' Remembered so a language change can rebuild this level from the same parent.
        SelectedIndexes(ListBoxIndex) = ItemGiven

        ListBoxGiven.Items.Clear()

        CurrLanguage = LanguageBox.SelectedIndex
        ' Create an abstract data to contain the Dictionary

        For I As Integer = 0 To 65535
            Count = 0
            ParentLine = -1
            'Does the parent column have a Parent row > 0 or "0" ?
            If Not IsNothing(WorksheetValues(I, ColumnParentNumber)) Then
                If WorksheetValues(I, ColumnParentNumber).Number > 0 Then
                    ParentLine = WorksheetValues(I, ColumnParentNumber).Number
                ElseIf WorksheetValues(I, ColumnParentNumber).Number = 0 Then
                    ParentLine = 0
                ElseIf WorksheetValues(I, ColumnParentNumber).Text = "" Then
                    ParentLine = 0
                End If
            Else
                ParentLine = 0
            End If

            If ParentLine = ItemGiven Then
                'It could be the item kept just for levels > 1
                Count += 1
            End If

            'Fill all cells in empty tabs with the first non empty value found
            IsEmpty = False
            If IsNothing(WorksheetValues(I, ColumnsLanguages(CurrLanguage))) Then
                IsEmpty = True
            ElseIf Trim(WorksheetValues(I, ColumnsLanguages(CurrLanguage)).Text) = "" Then
                IsEmpty = True
            End If
            If IsEmpty = True Then
                ' Languages are tried in ordinal order, which is header order, so the leftmost
                ' non-empty language column supplies the text.
                For J = 0 To MaxIndexLanguage
                    'If Not same language
                    'If non empty text per that language is found then use it for the current language
                    If Not IsNothing(WorksheetValues(I, ColumnsLanguages(J))) AndAlso
                            Trim(WorksheetValues(I, ColumnsLanguages(J)).Text) <> "" Then
                        ' This writes into the in-memory worksheet, so afterwards the row also
                        ' yields this text through GetTextAtPosition for the current language.
                        ' Example: FR is empty and EN at ordinal 0 holds "Steel beam", so the FR
                        ' cell becomes "Steel beam".
                        WorksheetValues.SetText(I, ColumnsLanguages(CurrLanguage),
                                                Trim(WorksheetValues(I, ColumnsLanguages(J)).Text))
                        Exit For
                    End If
                Next
            End If

            If Not IsNothing(WorksheetValues(I, ColumnsLanguages(CurrLanguage))) AndAlso
                Trim(WorksheetValues(I, ColumnsLanguages(CurrLanguage)).Text) <> "" Then
                Count += 1
                If Not IsNothing(WorksheetValues(I, ColumnNumber)) Then
                    If WorksheetValues(I, ColumnNumber).Number > 0 Then
                        'It could be the item kept just for leves > 1
                        Count += 1
                    End If
                End If
                ' Count = 3 means: the parent matches, the current language has text and the #
                ' column holds a positive value.
                If Count = 3 Then
                    'Line to be considered for being a parent
                    'Get reference value
                    CellText = ""
                    If Not IsNothing(WorksheetValues(I, ColumnsLanguages(CurrLanguage))) Then
                        CellText = WorksheetValues(I, ColumnsLanguages(CurrLanguage)).Text
                    End If
                    'Get sorting number
                    LangSeparatorValue = -1
                    If Not IsNothing(WorksheetValues(I, ColumnSortingOrder)) Then
                        LangSeparatorValue = WorksheetValues(I, ColumnSortingOrder).Number
                    End If
                    'Get the string to be added to the dictionary
                    If LangSeparatorValue = -1 Then
                        LangSeparatorValue = MaxInteger
                        MaxInteger += 1
                    End If
                    If Keys.ContainsKey(LangSeparatorValue) Then
                        LangSeparatorValue = MaxInteger
                        MaxInteger += 1
                    End If
                    ' The label is the text, then 500 spaces, then the row index. The spaces push
                    ' the row index out of view in the list, and GetRowInFile reads it back from
                    ' the last ten characters. Example: "Steel" at row 12 ends in eight spaces
                    ' followed by "12".
                    Keys.Add(LangSeparatorValue, CellText + Space(500) + Format(I, 0))
                End If
            End If
        Next
        Index = 0

        ' With no matching rows, Keys.Count - 1 is -1, which gives an empty array and an empty
        ' list.
        ReDim ArrayOfKeys(Keys.Count - 1)

        For Each DictionaryData In Keys
            ' The six-digit zero-padded prefix makes the string sort follow the numeric key, e.g.
            ' key 3 gives "000003", which sorts before "000012" from key 12.
            ArrayOfKeys(Index) = Format(DictionaryData.Key, "000000") + DictionaryData.Value
            Index += 1
        Next
        Array.Sort(ArrayOfKeys)

        'Add the data to the listbox
        For LangLoopIndex = 0 To ArrayOfKeys.Length - 1
            ' Strips the six-character sort prefix and keeps the text plus the hidden row index
            ' that later lookups rely on.
            Key = Mid(ArrayOfKeys(LangLoopIndex), 7)
            ListBoxGiven.Items.Add(Key)
        Next

        If DontClearLists = False Then
            For Zeroing = ListBoxIndex + 1 To 9
                SelectedIndexes(Zeroing) = -1
            Next
        End If

    End Sub

    ''' <summary>
    ''' Recovers the row index from the last ten characters of a label built by PopulateListBox; the
    ''' leading spaces are dropped when the string is converted to Integer.
    ''' </summary>
    Private Function GetRowInFile(ItemText As String) As Integer

        Return Strings.Right(ItemText, 10)

    End Function

    ''' <summary>
    ''' Reads the display text of the given column in the row encoded in a list label.
    ''' </summary>
    Private Function GetTextAtPosition(ItemText As String, ColumnPosition As Integer) As String
        Dim RowInExcel As Integer = Strings.Right(ItemText, 10)

        GetTextAtPosition = MyWorksheet.Cells(RowInExcel, ColumnPosition).Text

    End Function

    ''' <summary>
    ''' Collects the font of the cell at the label's row and the given column. Attributes the cell
    ''' does not define fall back to an empty font name, size 10, black, and no styles.
    ''' </summary>
    Private Function GetFormatAtPosition(ItemText As String, ColumnPosition As Integer) As FontDescription
        Dim RowInExcel As Integer = Strings.Right(ItemText, 10)
        Dim CurrCell As SpreadsheetGear.IRange = MyWorksheet.Cells(RowInExcel, ColumnPosition)

        If CurrCell.Font.NameDefined Then
            GetFormatAtPosition.FontName = CurrCell.Font.Name
        Else
            GetFormatAtPosition.FontName = ""
        End If
        If CurrCell.Font.SizeDefined Then
            GetFormatAtPosition.FontSize = CurrCell.Font.Size
        Else
            GetFormatAtPosition.FontSize = 10
        End If
        If CurrCell.Font.BoldDefined Then
            GetFormatAtPosition.Bold = CurrCell.Font.Bold
        Else
            GetFormatAtPosition.Bold = False
        End If
        If CurrCell.Font.ItalicDefined Then
            GetFormatAtPosition.Italic = CurrCell.Font.Italic
        Else
            GetFormatAtPosition.Italic = False
        End If
        If CurrCell.Font.UnderlineDefined Then
            ' Any underline style other than None counts as underlined, because the rich text box
            ' only has on or off.
            GetFormatAtPosition.Underlined = Not (CurrCell.Font.Underline = SpreadsheetGear.UnderlineStyle.None)
        Else
            GetFormatAtPosition.Underlined = False
        End If
        If CurrCell.Font.StrikethroughDefined Then
            GetFormatAtPosition.Strikethrough = CurrCell.Font.Strikethrough
        Else
            GetFormatAtPosition.Strikethrough = False
        End If
        If CurrCell.Font.ColorDefined Then
            GetFormatAtPosition.Color = System.Drawing.Color.FromArgb(CurrCell.Font.Color.A, CurrCell.Font.Color.R, CurrCell.Font.Color.G, CurrCell.Font.Color.B)
        Else
            GetFormatAtPosition.Color = System.Drawing.Color.Black
        End If
    End Function

    ''' <summary>
    ''' Font attributes of one spreadsheet cell, carried from GetFormatAtPosition to AssignFonts.
    ''' </summary>
    Private Structure FontDescription
        Dim FontName As String
        Dim FontSize As Integer
        Dim Color As System.Drawing.Color
        Dim Bold As Boolean
        Dim Italic As Boolean
        Dim Underlined As Boolean
        Dim Strikethrough As Boolean
    End Structure

    ''' <summary>
    ''' Applies the font of the cell for language ordinal index in the label's row to whatever is
    ''' selected in that language's rich text box, so the caller must select the target text first.
    ''' </summary>
    Private Sub AssignFonts(index As Integer, SelectedText As String)
        Dim FontDescr As FontDescription = GetFormatAtPosition(SelectedText, LangColumnPositions(index))
        Dim FontStile As System.Drawing.FontStyle

        ' Starts with no style flags and ORs in each attribute, e.g. bold plus underline gives
        ' Bold Or Underline.
        FontStile = 0
        If FontDescr.Bold Then
            FontStile = FontStile Or System.Drawing.FontStyle.Bold
        End If
        If FontDescr.Italic Then
            FontStile = FontStile Or System.Drawing.FontStyle.Italic
        End If
        If FontDescr.Underlined Then
            FontStile = FontStile Or System.Drawing.FontStyle.Underline
        End If
        If FontDescr.Strikethrough Then
            FontStile = FontStile Or System.Drawing.FontStyle.Strikeout
        End If

        RichTextBoxes(index).SelectionFont = New System.Drawing.Font(FontDescr.FontName, FontDescr.FontSize, FontStile)
        RichTextBoxes(index).SelectionColor = FontDescr.Color

    End Sub

    ''' <summary>
    ''' Returns the separator placed before a newly appended phrase, taken from the row's Character
    ''' to insert first cell. "[CR]" or an empty cell gives a carriage return, "[SP]" gives a space,
    ''' and any other text is used with those tokens replaced, e.g. "[SP]-[SP]" gives " - ". Without
    ''' that column it returns CR LF, although loading already requires the column.
    ''' </summary>
    Private Function GetCharToPutPrior(ItemText As String) As String
        Dim S As String, RowInExcel As Integer

        If ColumnCharToInsertFirst > -1 Then
            RowInExcel = Strings.Right(ItemText, 10)

            ' Upper-casing lets the exact-token cases ignore case, but the Case Else replacement
            ' only matches upper-case tokens.
            S = UCase(Trim(MyWorksheet.Cells(RowInExcel, ColumnCharToInsertFirst).Text))

            Select Case S
                Case "[CR]"
                    Return vbCr
                Case "[SP]"
                    Return " "
                Case ""
                    Return vbCr
                Case Else
                    GetCharToPutPrior = Trim(MyWorksheet.Cells(RowInExcel, ColumnCharToInsertFirst).Text).Replace("[CR]", vbCr).Replace("[SP]", " ")
            End Select
        Else
            GetCharToPutPrior = vbCrLf
        End If

    End Function

    ''' <summary>
    ''' Handles a double-click in ListBox. It appends the focused row's text in every language to
    ''' the matching rich text box, then expands the next level and fills BoxToPopulate with that
    ''' row's children. ListBoxIndex is the level of BoxToPopulate; the last level passes Nothing
    ''' for both, so no index past 9 reaches PopulateListBox.
    ''' </summary>
    Private Sub AddTextToBoxes(ByRef ListBox As ListBox, ByRef BoxToPopulate As ListBox,
                               ByRef NavigationGroupToExpand As NavigationBarGroup,
                               ListBoxIndex As Integer)

        Dim FocusedIndex As Integer
        Dim LangLoopIndex As Integer
        Dim Positions As Integer
        Dim MessageString As String
        Dim CharToBeAdded As String

        FocusedIndex = ListBox.FocusedItemIndex

        ' A negative focused index means no item has focus, and the double-click does nothing.
        If FocusedIndex >= 0 Then

            ListBox.SelectedItemIndex = FocusedIndex

            ' Language ordinals line up across LangColumnPositions and RichTextBoxes, so loop
            ' index n writes column n's text into box n.
            For LangLoopIndex = 0 To LangColumnPositions.Length - 1
                MessageString = GetTextAtPosition(ListBox.Items(FocusedIndex).ToString(), LangColumnPositions(LangLoopIndex))

                Positions = Len(RichTextBoxes(LangLoopIndex).Text)
                CharToBeAdded = GetCharToPutPrior(ListBox.Items(FocusedIndex).ToString)
                ' No separator goes before the first phrase in a box.
                If Len(RichTextBoxes(LangLoopIndex).Text) = 0 Then CharToBeAdded = ""

                Positions = Positions + Len(CharToBeAdded)

                RichTextBoxes(LangLoopIndex).AppendText(CharToBeAdded + MessageString)
                ' Selects only the appended phrase, after the separator, so AssignFonts styles it
                ' and leaves earlier phrases unchanged.
                RichTextBoxes(LangLoopIndex).Select(Len(RichTextBoxes(LangLoopIndex).Text) - Len(MessageString), Len(MessageString))
                AssignFonts(LangLoopIndex, ListBox.Items(FocusedIndex).ToString)
            Next

            If Not IsNothing(NavigationGroupToExpand) Then
                NavigationGroupToExpand.Expanded = True
            End If

            If Not IsNothing(BoxToPopulate) Then
                ' The chosen item's row index becomes the parent filter for the next level, and
                ' this also marks all deeper levels -1.
                PopulateListBox(BoxToPopulate, GetRowInFile(ListBox.Items(FocusedIndex).ToString), ListBoxIndex)
            End If
        End If

    End Sub
#Region "Boxes double click"

    ''' <summary>
    ''' Each level feeds the next: a double-click in list N fills list N+1 and expands group N+1.
    ''' </summary>
    Private Sub ListBox1_PreviewMouseDoubleClick(sender As Object, e As EventArgs) Handles ListBox1.PreviewMouseDoubleClick
        AddTextToBoxes(ListBox1, ListBox2, NavigationBarGroup2, 1)
    End Sub

    Private Sub ListBox2_PreviewMouseDoubleClick(sender As Object, e As EventArgs) Handles ListBox2.PreviewMouseDoubleClick
        AddTextToBoxes(ListBox2, ListBox3, NavigationBarGroup3, 2)
    End Sub

    Private Sub ListBox3_PreviewMouseDoubleClick(sender As Object, e As EventArgs) Handles ListBox3.PreviewMouseDoubleClick
        AddTextToBoxes(ListBox3, ListBox4, NavigationBarGroup4, 3)
    End Sub

    Private Sub ListBox4_PreviewMouseDoubleClick(sender As Object, e As EventArgs) Handles ListBox4.PreviewMouseDoubleClick
        AddTextToBoxes(ListBox4, ListBox5, NavigationBarGroup5, 4)
    End Sub

    'ListBox5_PreviewMouseDoubleClick
    Private Sub ListBox5_PreviewMouseDoubleClick(sender As Object, e As EventArgs) Handles ListBox5.PreviewMouseDoubleClick
        AddTextToBoxes(ListBox5, ListBox6, NavigationBarGroup6, 5)
    End Sub

    Private Sub ListBox6_PreviewMouseDoubleClick(sender As Object, e As EventArgs) Handles ListBox6.PreviewMouseDoubleClick
        AddTextToBoxes(ListBox6, ListBox7, NavigationBarGroup7, 6)
    End Sub

    Private Sub ListBox7_PreviewMouseDoubleClick(sender As Object, e As EventArgs) Handles ListBox7.PreviewMouseDoubleClick
        AddTextToBoxes(ListBox7, ListBox8, NavigationBarGroup8, 7)
    End Sub

    Private Sub ListBox8_PreviewMouseDoubleClick(sender As Object, e As EventArgs) Handles ListBox8.PreviewMouseDoubleClick
        AddTextToBoxes(ListBox8, ListBox9, NavigationBarGroup9, 8)
    End Sub

    Private Sub ListBox9_PreviewMouseDoubleClick(sender As Object, e As EventArgs) Handles ListBox9.PreviewMouseDoubleClick
        AddTextToBoxes(ListBox9, ListBox10, NavigationBarGroup10, 9)
    End Sub

    Private Sub ListBox10_PreviewMouseDoubleClick(sender As Object, e As EventArgs) Handles ListBox10.PreviewMouseDoubleClick
        ' The tenth level only appends text; it has no deeper list.
        AddTextToBoxes(ListBox10, Nothing, Nothing, 10)
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds every level that still has a recorded parent, so the lists show labels in the newly
    ''' selected language while deeper levels stay intact. It then shows the matching tab. Row
    ''' indexes in the labels do not change, so later double-clicks still resolve to the same rows.
    ''' </summary>
    Private Sub LanguageBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LanguageBox.SelectedIndexChanged
        If FormIsLoaded Then
            For LoopToPopulate = 0 To 9
                If SelectedIndexes(LoopToPopulate) >= 0 Then
                    Select Case LoopToPopulate
                        Case 0
                            PopulateListBox(ListBox1, 0, 0, True)
                        Case 1
                            PopulateListBox(ListBox2, SelectedIndexes(1), 1, True)
                        Case 2
                            PopulateListBox(ListBox3, SelectedIndexes(2), 2, True)
                        Case 3
                            PopulateListBox(ListBox4, SelectedIndexes(3), 3, True)
                        Case 4
                            PopulateListBox(ListBox5, SelectedIndexes(4), 4, True)
                        Case 5
                            PopulateListBox(ListBox6, SelectedIndexes(5), 5, True)
                        Case 6
                            PopulateListBox(ListBox7, SelectedIndexes(6), 6, True)
                        Case 7
                            PopulateListBox(ListBox8, SelectedIndexes(7), 7, True)
                        Case 8
                            PopulateListBox(ListBox9, SelectedIndexes(8), 8, True)
                        Case 9
                            PopulateListBox(ListBox10, SelectedIndexes(9), 9, True)
                    End Select
                End If
            Next
            ' Tabs were added in the same order as LanguageBox items, so the same index selects
            ' the matching language tab.
            TabControl1.SelectedIndex = LanguageBox.SelectedIndex
        End If
    End Sub

    ''' <summary>
    ''' Closes the form by disposing it; the text built so far is not kept.
    ''' </summary>
    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Only stores the arguments before the designer creates the controls; the workbook is read
    ''' later, when the timer started in Load fires.
    ''' </summary>
    Public Sub New(FullPath As String, FileName As String, Mainform As Elegant.Ui.MainForm)
        Me.FullPath = FullPath
        Me.FileName = FileName
        Me.OwnerMainform = Mainform

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Returns True when any language box has text; otherwise it warns the user and returns False,
    ''' which keeps a drag from being armed.
    ''' </summary>
    Private Function IsThereSomethingToBeInserted() As Boolean
        Dim IrichTextBox As Integer
        For IrichTextBox = 0 To TabControl1.TabCount - 1
            If RichTextBoxes(IrichTextBox).Text.Length > 0 Then
                Return True
            End If
        Next

        QDAPI.Common.MsgBox(My.Resources.NoTextFound, MsgBoxStyle.Exclamation, My.Resources.NoTextToInsert, CType(0, MsgBoxResult))
        Return False

    End Function

#Region "Drag&Drop"
    ''' <summary>
    ''' Set on mouse down only when there is text to insert, and cleared at the end of each mouse
    ''' move, so the drag starts on the first move after a valid press.
    ''' </summary>
    Private MouseIsDownOnButtonInsertLine As Boolean = False
    Private MouseIsDownOnButtonWordDocument As Boolean = False
    Dim OwnerMainform As Elegant.Ui.MainForm

    Private Sub InsertAsLine_MouseDown(sender As Object, e As MouseEventArgs) Handles InsertAsLine.MouseDown
        If IsThereSomethingToBeInserted() Then
            MouseIsDownOnButtonInsertLine = True
            InsertAsLine.AllowDrop = True
        End If
    End Sub

    ''' <summary>
    ''' Custom data format names that a drop target looks up to read the dragged data.
    ''' </summary>
    Private DragLineFromBuilder As String = "QDV_LineFromBuilder"
    Private DragWordFromBuilder As String = "QDV_WordFromBuilder"
    ''' <summary>
    ''' On the first move after a valid press, packs each tab's language code with its box text into
    ''' a dictionary and starts a copy drag. Two tabs with the same code would make Add throw.
    ''' </summary>
    Private Sub InsertAsLine_MouseMove(sender As Object, e As MouseEventArgs) Handles InsertAsLine.MouseMove
        If MouseIsDownOnButtonInsertLine Then
            Dim TabsAndLanguagesDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
            Dim I As Integer

            For I = 0 To TabControl1.TabCount - 1
                TabsAndLanguagesDictionary.Add(TabControl1.TabPages(I).Text, RichTextBoxes(I).Text)
            Next

            Dim data As DataObject = New DataObject()
            Dim myFormat As DataFormats.Format = DataFormats.GetFormat(DragLineFromBuilder)
            data.SetData(myFormat.Name, TabsAndLanguagesDictionary)

            ' The data will be copied over when the button is dropped over the Mainform
            Me.InsertAsLine.DoDragDrop(data, DragDropEffects.Copy)

        End If

        ' Cleared once DoDragDrop has returned, or right away when no drag ran, so any further
        ' drag needs a new press.
        MouseIsDownOnButtonInsertLine = False

    End Sub

    ''' <summary>
    ''' Like the line button, this arms the drag only when some box has text.
    ''' </summary>
    Private Sub InsertAsWordDocument_MouseDown(sender As Object, e As MouseEventArgs) Handles InsertAsWordDocument.MouseDown
        If IsThereSomethingToBeInserted() = False Then
            Exit Sub
        End If
        MouseIsDownOnButtonWordDocument = True
        InsertAsWordDocument.AllowDrop = True
    End Sub

    Private Sub InsertAsWordDocument_MouseMove(sender As Object, e As MouseEventArgs) Handles InsertAsWordDocument.MouseMove
        If MouseIsDownOnButtonWordDocument Then

            Dim data As DataObject = New DataObject()
            Dim myFormat As DataFormats.Format = DataFormats.GetFormat(DragWordFromBuilder)
            ' The .docx is rebuilt from the boxes each time a drag starts; if saving fails, the
            ' data holds Nothing after the error message.
            data.SetData(myFormat.Name, BuildWordDocument)

            ' The data will be copied over when the button is dropped over the Mainform
            Me.InsertAsWordDocument.DoDragDrop(data, DragDropEffects.Copy)

        End If

        MouseIsDownOnButtonWordDocument = False

    End Sub

    ''' <summary>
    ''' Converts the language boxes into a Word document with one paragraph per language, each
    ''' wrapped in a bookmark named after its tab, and returns the saved file's bytes. Characters
    ''' are read one at a time through the selection, and consecutive characters with the same font
    ''' name, size, style and color are gathered into one run.
    ''' </summary>
    Private Function BuildWordDocument() As Byte()
        Dim IRichtextbox As Integer
        Dim FilePath As String
        Dim Document As New GemBox.Document.DocumentModel()
        Dim Section As New GemBox.Document.Section(Document)
        Dim MyBlock As GemBox.Document.Paragraph = Nothing
        Dim PreviousFontStyle As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular
        Dim CurrFontName As String = ""
        Dim CurrColor As System.Drawing.Color
        Dim PreviousFontSize As Integer = 0
        Dim Builder As New StringBuilder
        Dim PreviousTabCode As String = ""

        For IrichTextBox = 0 To TabControl1.TabCount - 1
            ' A tab's paragraph is added to the section only when the next tab starts; the last
            ' one is added after the loop.
            If Not IsNothing(MyBlock) Then
                AddBookmarkedBlock(Section, MyBlock, Document, PreviousTabCode)
            End If
            PreviousTabCode = Trim(TabControl1.TabPages(IrichTextBox).Text)

            MyBlock = New GemBox.Document.Paragraph(Document)
            For index = 0 To RichTextBoxes(IrichTextBox).Text.Length - 1
                RichTextBoxes(IrichTextBox).Select(index, 1)
                Dim Fonts As System.Drawing.Font = RichTextBoxes(IrichTextBox).SelectionFont
                Dim FontSize As Integer = Fonts.Size
                Dim FontName As String = Fonts.Name
                Dim FontStyle As System.Drawing.FontStyle = Fonts.Style
                Dim FontColor As System.Drawing.Color = RichTextBoxes(IrichTextBox).SelectionColor
                Dim Different As Boolean = False

                ' A change from the previous character in font name, size, style or color marks a
                ' run boundary.
                If Not IsNothing(CurrFontName) AndAlso FontName <> CurrFontName Then
                    Different = True
                End If
                If Not Different AndAlso Not IsNothing(PreviousFontSize) AndAlso FontSize <> PreviousFontSize Then
                    Different = True
                End If
                If Not Different AndAlso Not IsNothing(PreviousFontStyle) AndAlso FontStyle <> PreviousFontStyle Then
                    Different = True
                End If
                If Not Different AndAlso Not IsNothing(CurrColor) AndAlso FontColor <> CurrColor Then
                    Different = True
                End If

                Dim CarriageReturn As Boolean = False

                ' A line-feed character closes the current run and is emitted as a Word line break
                ' instead of text.
                If RichTextBoxes(IRichtextbox).SelectedText = vbLf Then
                    CarriageReturn = True
                End If
                ' A run is written when the formatting changes after the first character, at the
                ' last character, or at a line feed. The characters already in Builder share the
                ' previous character's formatting, which is why the Previous and Curr values are
                ' used below. Example: "ab" plain then "C" bold; at "C" the run "ab" is written as
                ' plain, and "C" starts a new run.
                If Different And index > 0 Or index = RichTextBoxes(IrichTextBox).Text.Length - 1 Or CarriageReturn Then

                    ' At the last character, that character is appended before the run is written
                    ' so it is not lost, unless it is a line feed.
                    If CarriageReturn = False AndAlso index = RichTextBoxes(IrichTextBox).Text.Length - 1 Then
                        'If not, adds it now
                        Builder.Append(RichTextBoxes(IrichTextBox).SelectedText)

                    End If
                    Dim MyRun As GemBox.Document.Run = New GemBox.Document.Run(Document)
                    MyRun.Text = Builder.ToString
                    Dim Format As GemBox.Document.CharacterFormat = MyRun.CharacterFormat
                    If (PreviousFontStyle And System.Drawing.FontStyle.Bold) = System.Drawing.FontStyle.Bold Then
                        Format.Bold = True
                    Else
                        Format.Bold = False
                    End If
                    If (PreviousFontStyle And System.Drawing.FontStyle.Italic) = System.Drawing.FontStyle.Italic Then
                        Format.Italic = True
                    Else
                        Format.Italic = False
                    End If

                    If (PreviousFontStyle And System.Drawing.FontStyle.Underline) = System.Drawing.FontStyle.Underline Then
                        Format.UnderlineStyle = GemBox.Document.UnderlineType.Single
                    Else
                        Format.UnderlineStyle = GemBox.Document.UnderlineType.None
                    End If
                    If (PreviousFontStyle And System.Drawing.FontStyle.Strikeout) = System.Drawing.FontStyle.Strikeout Then
                        Format.Strikethrough = True
                    Else
                        Format.Strikethrough = False
                    End If

                    Format.FontColor = ConvertColorToGem(CurrColor)
                    Format.FontName = CurrFontName
                    Format.Size = PreviousFontSize
                    Format = Nothing

                    MyBlock.Inlines.Add(MyRun)

                    'Adds Carriage Return if present in the last clause
                    If CarriageReturn Then
                        MyBlock.Inlines.Add(New GemBox.Document.SpecialCharacter(Document, GemBox.Document.SpecialCharacterType.LineBreak))
                    End If

                    ' Empties the buffer for the next run; the current character is appended just
                    ' below, so it opens that run.
                    Builder.Clear()
                End If
                If RichTextBoxes(IRichtextbox).SelectedText <> vbLf Then
                    Builder.Append(RichTextBoxes(IRichtextbox).SelectedText)
                End If
                ' These values now describe the characters in Builder and are used when the next
                ' run is written.
                PreviousFontStyle = FontStyle
                PreviousFontSize = FontSize
                CurrFontName = FontName
                CurrColor = FontColor
            Next
            ' Text from one tab never carries into the next tab's first run.
            Builder.Clear()
        Next

        If Not IsNothing(MyBlock) Then
            AddBookmarkedBlock(Section, MyBlock, Document, PreviousTabCode)
        End If

        Document.Sections.Add(Section)

        ' The document is saved to a temporary .docx file and read back as bytes, because the drop
        ' data is a byte array.
        FilePath = CommonUtility.GetQdvTempFileName(".docx", "QDVTempFiles", "QDVtemp_", False)
        Try
            Document.Save(FilePath)
            Return QDAPI.Common.SingleAPI().MyBlobManager.FileToByteArray(FilePath)
        Catch e As Exception
            QDAPI.Common.MsgBox(e.Message, MsgBoxStyle.Critical, "", CType(0, MsgBoxResult))
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the whole stream into a byte array and closes the stream.
    ''' </summary>
    Private Function GetStreamAsByteArray(stream As Stream) As Byte()

        Dim streamLength As Integer = Convert.ToInt32(stream.Length)
        Dim data((streamLength)) As Byte
        stream.Read(data, 0, streamLength)
        ' Close the stream
        stream.Close()
        Return data

    End Function

    ''' <summary>
    ''' Wraps the paragraph in a bookmark named LANGUAGE_ plus the language code, with hyphens
    ''' turned into underscores (e.g. "FR-FR" becomes LANGUAGE_FR_FR), and adds it to the section.
    ''' MyBlock is passed ByRef and set to Nothing, so the caller's reference is cleared after each
    ''' paragraph is added.
    ''' </summary>
    Private Sub AddBookmarkedBlock(ByRef Section As GemBox.Document.Section, ByRef MyBlock As GemBox.Document.Paragraph, ByRef Document As GemBox.Document.DocumentModel, LanguageCode As String)

        'Adds the block to the Bookmark
        Dim BookmarkName As String = "LANGUAGE_" + LanguageCode
        BookmarkName = BookmarkName.Replace("-", "_")
        Dim BookmarkStart As New GemBox.Document.BookmarkStart(Document, BookmarkName)
        Dim BookmarkEnd As New GemBox.Document.BookmarkEnd(Document, BookmarkName)
        ' The start goes before the first inline and the end after the last, so the bookmark spans
        ' the whole paragraph.
        MyBlock.Inlines.Insert(0, BookmarkStart)
        MyBlock.Inlines.Add(BookmarkEnd)

        Section.Blocks.Add(MyBlock)
        MyBlock = Nothing

    End Sub

    ''' <summary>
    ''' Converts a System.Drawing.Color value to GemBox.Document.Color.
    ''' </summary>
    ''' <param name="color">Color to convert.</param>
    ''' <returns>Converted color.</returns>
    Private Function ConvertColorToGem(color As System.Drawing.Color) As GemBox.Document.Color
        ' Only red, green and blue are passed on; the alpha channel is dropped.
        Return New GemBox.Document.Color(color.R, color.G, color.B)

    End Function

    ''' <summary>
    ''' The insert buttons work only by dragging; a plain click just shows a hint.
    ''' </summary>
    Private Sub InsertAsLine_Click(sender As Object, e As EventArgs) Handles InsertAsLine.Click
        QDAPI.Common.MsgBox(My.Resources.DragButtonMinutes, MsgBoxStyle.Information, My.Resources.NotClickable, CType(0, MsgBoxResult))
    End Sub

    Private Sub InsertAsWordDocument_Click(sender As Object, e As EventArgs) Handles InsertAsWordDocument.Click
        QDAPI.Common.MsgBox(My.Resources.DragButtonWBS, MsgBoxStyle.Information, My.Resources.NotClickable, CType(0, MsgBoxResult))
    End Sub

#End Region

End Class
