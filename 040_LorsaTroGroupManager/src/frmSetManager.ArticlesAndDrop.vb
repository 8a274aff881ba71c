' Outside edit mode, limits the workbook view to each input sheet's named visible area. It also
' reacts to drag-and-drop, removes, overwrites and inserts article rows, finds and selects group
' rows, cycles the sort column and runs an incremental search. Most of these methods read the
' shared `CurrentViewMode`, `MaxRow`, `MaxRow2` and `SortColumn`. Article edits call
' `UnprotectWorkbooks` first and `ProtectWorkBooks` in a Finally block, and those run in an undo
' transaction end with either a commit or a rollback. Programmatic writes to the search box are
' wrapped in `TextChangingByProgram` so its change handler ignores them.
Imports Elegant.Ui
Imports QDAPI
Imports QDVUserAPI
Imports LorsaTro.Common
Imports MelneRia
Imports SpreadsheetGear

Partial Public Class frmSetManager
    Inherits System.Windows.Forms.Form
    Implements IEditColumns, IMultipleSets, IExecutionContextProvider

#Region "Selection of cells to show in the Selected Articles sheet"

    ''' <summary>
    ''' The `wbView1` context menu depends on edit mode and on whether a column is selected. The
    ''' `wbView2` items are enabled by edit mode plus the active tab: tab 0 is the article sheet,
    ''' tab 1 is left out of most sheet-level actions, and tabs above 1 are the remaining sheets.
    ''' </summary>
    Private Sub AdaptRightMouseMenues()
        If CurrentViewMode = ViewMode.EditCells Then
            If ColumnSelected Then
                wbView1.ContextMenuStrip = ContextMenuSetsHeaders
            Else
                wbView1.ContextMenuStrip = SetMenuStrip
            End If
        Else
            wbView1.ContextMenuStrip = Nothing
        End If
        ' enable or disable menu items
        CutToolStripMenuItem1.Enabled = (CurrentViewMode = ViewMode.EditCells)
        PasteToolStripMenuItem1.Enabled = (CurrentViewMode = ViewMode.EditCells)
        PasteSpecialToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells)
        ' Defining or undefining names is allowed on every tab except index 1, including the
        ' article sheet.
        DefineNameToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells) And wbView2.ActiveTabIndex <> 1
        UndefineAsInputFieldToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells) And wbView2.ActiveTabIndex <> 1
        AddFieldsToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells) And wbView2.ActiveTabIndex = 0
        InsertControlToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells) And wbView2.ActiveTabIndex > 1
        InsertSheetToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells)
        RenameSheetToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells) And wbView2.ActiveTabIndex > 1
        MoveSheetToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells) And wbView2.ActiveTabIndex > 1
        DeleteSheetToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells) And wbView2.ActiveTabIndex > 1
        SetVisibleAreaToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells) And wbView2.ActiveTabIndex > 1

        ' Deleting needs the article tab and an active row above 1, which matches
        ' `RemoveArticles`, since that method only acts from row 2 downward.
        DeleteSelectedArticlesToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells) And wbView2.ActiveTabIndex = 0 And wbView2.ActiveCell.Row > 1
        InsertVirtualArticleToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells) And wbView2.ActiveTabIndex = 0
        ' This condition, also used by the five items below, accepts either a data row (row 2 or
        ' later) on the article tab or any cell on a tab beyond index 1.
        PasteNameToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells) And ((wbView2.ActiveTabIndex = 0 And wbView2.ActiveCell.Row > 1) Or wbView2.ActiveTabIndex > 1)
        DefineAsInputFieldToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells) And ((wbView2.ActiveTabIndex = 0 And wbView2.ActiveCell.Row > 1) Or wbView2.ActiveTabIndex > 1)
        DefineAsOutputFieldToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells) And ((wbView2.ActiveTabIndex = 0 And wbView2.ActiveCell.Row > 1) Or wbView2.ActiveTabIndex > 1)
        InsertCheckboxToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells) And ((wbView2.ActiveTabIndex = 0 And wbView2.ActiveCell.Row > 1) Or wbView2.ActiveTabIndex > 1)
        InsertComboboxToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells) And ((wbView2.ActiveTabIndex = 0 And wbView2.ActiveCell.Row > 1) Or wbView2.ActiveTabIndex > 1)
        ManageFieldsToolStripMenuItem.Enabled = (CurrentViewMode = ViewMode.EditCells) And ((wbView2.ActiveTabIndex = 0 And wbView2.ActiveCell.Row > 1) Or wbView2.ActiveTabIndex > 1)
        ' `AndAlso` means the format command's own Enabled state is only consulted in edit mode.
        FormatCellsToolStripMenuItem1.Enabled = (CurrentViewMode = ViewMode.EditCells) AndAlso ApplicationCommands.FormatCells.Enabled

        ' Unlike the items above, this one ignores the view mode and tests the worksheet index
        ' instead of the tab index.
        OpenSourceToolStripMenuItem.Enabled = (wbView2.ActiveWorksheet.Index = 0 And wbView2.ActiveCell.Row > 1)
    End Sub


    ''' <summary>
    ''' Does nothing in edit mode or while a cell is being edited, so the full workbook stays
    ''' reachable there.
    ''' </summary>
    Private Sub AdaptToVisibleArea()
        If CurrentViewMode = ViewMode.EditCells Then
            Exit Sub
        End If

        ' Read before `DisplayReference` is cleared below, so it records whether a restricted
        ' display was already active and decides whether the tab selection is restored later.
        Dim ShowSelectionFrame As Boolean = (wbView2.DisplayReference <> "")
        If wbView2.IsEditing Then
            Exit Sub
        End If
        Dim VisibleArea As String = ""
        wbView2.DisplayReference = ""
        If wbView2.ActiveWorkbookWindowInfo IsNot Nothing Then
            wbView2.ActiveWorkbookWindowInfo.DisplayWorkbookTabs = True
            For Each sh As IWorksheet In wbView2.ActiveWorkbook.Worksheets
                sh.WindowInfo.DisplayHeadings = False
                sh.WindowInfo.DisplayGridlines = False

                ' Every sheet is protected as it is visited, whether or not it contributes a
                ' visible area.
                sh.Protect("")
                Dim objRange As IName = sh.Names("QDV_System_VisibleArea")
                If objRange IsNot Nothing AndAlso sh.Cells("A1").Text <> "{HIDESHEET}" Then
                    ' A sheet adds its range only if it has the visible-area name and its A1 text
                    ' is not `{HIDESHEET}`; the leading "=" of the reference is stripped. With ";"
                    ' as separator, two sheets give "Form!$A$1:$D$20;Extra!$B$2:$C$9;", and the
                    ' trailing separator is removed afterwards.
                    VisibleArea &= objRange.RefersTo.TrimStart("="c) & clGlobalization.ListSeparator
                End If
            Next

            If VisibleArea <> "" Then
                VisibleArea = VisibleArea.TrimEnd(clGlobalization.ListSeparator)   'remove last ";"
                ' Unless the data sheet cell (11,1) holds "Y" in any case, the article rows are
                ' shown too. For example, `MaxRow2` = 5 appends the article sheet name followed by
                ' "!$1:$6".
                If DataSheet.Cells(11, 1).Text.ToUpper <> "Y" Then
                    VisibleArea &= clGlobalization.ListSeparator & ArticleSheet.Name & "!$1:$" & (MaxRow2 + 1).ToString
                End If

                If ShowSelectionFrame AndAlso wbView2.ActiveWorksheet IsNot Nothing Then
                    Dim SelectedSheet As String = wbView2.ActiveWorksheet.Name
                    'avoid strange side effect when ActivTabIndex is set and visible area contains only one range
                    wbView2.DisplayReference = VisibleArea
                    ' The sheet name is also tried with its apostrophes doubled, because quoted
                    ' sheet names escape apostrophes that way inside a reference.
                    If VisibleArea.Contains(SelectedSheet) Or VisibleArea.Contains(SelectedSheet.Replace("'", "''")) Then
                        Dim Ranges() As String = VisibleArea.Split(clGlobalization.ListSeparator)
                        ' Tabs follow the order of ranges in `DisplayReference`, so the index of
                        ' the first range that mentions the active sheet becomes the active tab.
                        ' The match is a plain substring test.
                        For i As Integer = 0 To Ranges.Count - 1
                            If Ranges(i).Contains(SelectedSheet) Or Ranges(i).Contains(SelectedSheet.Replace("'", "''")) Then
                                wbView2.ActiveTabIndex = i
                                Exit For
                            End If
                        Next
                    End If
                Else
                    wbView2.DisplayReference = VisibleArea
                End If
                lblPanel3Top.Text = My.Resources.Resources.GRP_InputForm
            Else
                ' When no sheet defines a visible area, only the article rows are shown and the
                ' panel is labelled as the article list.
                wbView2.DisplayReference = ArticleSheet.Name & "!$1:$" & (MaxRow2 + 1).ToString
                lblPanel3Top.Text = My.Resources.Resources.GRP_ListOfArticles
            End If
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Any view mode other than these three leaves the caption unchanged.
    ''' </summary>
    Friend Sub AdaptCaptionText()
        Select Case CurrentViewMode
            Case ViewMode.Normal
                Text = _dbInfo.Name
            Case ViewMode.Readonly
                Text = String.Format(My.Resources.Resources.GRP_Caption_Readonly, _dbInfo.QdvDbPath.FriendlyName)
            Case ViewMode.EditCells
                Text = String.Format(My.Resources.Resources.GRP_Caption_ReadWrite, _dbInfo.QdvDbPath.FriendlyName)
        End Select
    End Sub

    ''' <summary>
    ''' Only article-reference drags are accepted, and only if the list is not empty, the first
    ''' article's database name ends with ".grp" (case-insensitive) and the target row is above 0.
    ''' The remaining dragged articles are not checked.
    ''' </summary>
    Friend Function OnDropableDestination1(ByVal data As IDataObject, ByVal selection As IRange, ByRef PositionToDrop As MyWorkbookView.DropPosition) As Boolean
        'drop type = dragsources.DragArticleRefs
        If data.GetDataPresent(MelneRia.DragDrop.DragArticleRefs) Then
            Dim dragimage As ArticleDatabase.ArticlesImage = CType(data.GetData(MelneRia.DragDrop.DragArticleRefs),
                                                                    ArticleDatabase.ArticlesImage)
            If dragimage.Articles.Count >= 1 AndAlso dragimage.Articles(0).DatabaseName.ToLower.EndsWith(".grp") AndAlso selection.Row > 0 Then
                PositionToDrop = MyWorkbookView.DropPosition.Cell
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Article references may be dropped only on worksheet index 0, within rows 0 to `MaxRow2`;
    ''' plain article drags and every other format are rejected.
    ''' </summary>
    Friend Function OnDropableDestination2(ByVal data As IDataObject, ByVal selection As IRange, ByRef PositionToDrop As MyWorkbookView.DropPosition) As Boolean
        'drop type = dragsources.DragArticleRefs
        If data.GetDataPresent(MelneRia.DragDrop.DragArticleRefs) Then
            If selection.Worksheet.Index = 0 And selection.Row >= 0 And selection.Row <= MaxRow2 Then
                PositionToDrop = MyWorkbookView.DropPosition.Cell
                Return True
            Else
                Return False
            End If
        Else
            If data.GetDataPresent(MelneRia.DragDrop.DragArticles) Then
                Return False
            Else
                Return False
            End If
        End If
    End Function

#Region "Remove articles"

    ''' <summary>
    ''' Acts only when the selection starts at row 2 or later, and deletes the whole rows of the
    ''' selection inside one undo transaction.
    ''' </summary>
    Private Sub RemoveArticles()
        Try
            UnprotectWorkbooks()
            If wbView2.RangeSelection.Row >= 2 Then
                clundo.BeginTransaction(My.Resources.Resources.RemoveArticles, Nothing, False)
                ' If the delete reports failure, the transaction is rolled back and `MaxRow2`
                ' keeps its value.
                If commandLauncher.ExcelDelete(wbView2.RangeSelection.EntireRow) Then
                    ' `MaxRow2` is reduced by the row count of each area starting at row 2 or
                    ' later. For example, areas covering rows 3–4 and row 7 lower it by 3.
                    For Each Area As IRange In wbView2.RangeSelection.Areas
                        If Area.Row >= 2 Then
                            MaxRow2 -= Area.RowCount
                        End If
                    Next
                    clundo.CommitTransaction(Nothing)
                    ' Runs only after the commit and the `MaxRow2` update, and the rows are then
                    ' marked as needing to be stored.
                    AdaptDisplayReference()
                    MustBeStored = True
                Else
                    clundo.RollBackTransaction()
                End If
            End If
        Catch ex As Exception
            clundo.RollBackTransaction()
            Utility.MyError(ex, True)
        Finally
            ' Protection is restored whether the delete succeeded, failed or threw.
            ProtectWorkBooks()
        End Try
    End Sub
#End Region

#Region "Replace the articles with fields"

    ''' <summary>
    ''' Overwrites columns 1–7 of rows `FirstRowToReplace` through `FirstRowToReplace +
    ''' NrArticlesToReplace - 1` with the leading articles of the image. For example, 2 articles
    ''' from row 5 fill rows 5 and 6. The image must hold at least `NrArticlesToReplace` articles,
    ''' and exceptions propagate after reprotection because there is no Catch.
    ''' </summary>
    Private Sub ReplaceArticles(ByVal ArticlesImage As ArticleDatabase.ArticlesImage, NrArticlesToReplace As Integer, FirstRowToReplace As Integer)
        Try
            UnprotectWorkbooks()
            'this will replace the rows NrArticlesToReplace, starting at FirstRowToReplace with the articles in Articles
            For i As Integer = 0 To NrArticlesToReplace - 1
                Dim Art As ArticleDatabase.ArticlesImage.ArticlesImg = ArticlesImage.Articles(i)
                Dim RowToUpdate As Integer = i + FirstRowToReplace

                ' Cells holding formulas are left untouched. Text fields get a leading apostrophe
                ' so they are stored as literal text, while the path in column 6 is written as is.
                If Not ArticleSheet.Cells(RowToUpdate, 1).HasFormula Then commandLauncher.ExcelEditCell(ArticleSheet.Cells(RowToUpdate, 1), "'" & Art.Description, False)
                If Not ArticleSheet.Cells(RowToUpdate, 2).HasFormula Then commandLauncher.ExcelEditCell(ArticleSheet.Cells(RowToUpdate, 2), "'" & Art.Reference, False)
                If Not ArticleSheet.Cells(RowToUpdate, 3).HasFormula Then commandLauncher.ExcelEditCell(ArticleSheet.Cells(RowToUpdate, 3), "'" & Art.Family, False)
                If Not ArticleSheet.Cells(RowToUpdate, 4).HasFormula Then commandLauncher.ExcelEditCell(ArticleSheet.Cells(RowToUpdate, 4), "'" & Art.Manufacturer, False)
                If Not ArticleSheet.Cells(RowToUpdate, 5).HasFormula Then commandLauncher.ExcelEditCell(ArticleSheet.Cells(RowToUpdate, 5), "'" & Art.UserDefinedField, False)
                If Not ArticleSheet.Cells(RowToUpdate, 6).HasFormula Then commandLauncher.ExcelEditCell(ArticleSheet.Cells(RowToUpdate, 6), Art.Path, False)
                If Not ArticleSheet.Cells(RowToUpdate, 7).HasFormula Then commandLauncher.ExcelEditCell(ArticleSheet.Cells(RowToUpdate, 7), "'" & Art.DatabaseName, False)
                Art = Nothing
            Next
        Finally
            ProtectWorkBooks()
        End Try
    End Sub

#End Region

#Region "Virtual articles"

    ''' <summary>
    ''' Acts when the selection is on row 0 or row 2 and later; a selection on row 1 does nothing.
    ''' </summary>
    Private Sub InsertVirtualArticles()
        Try
            UnprotectWorkbooks()
            If wbView2.RangeSelection.Row = 0 OrElse wbView2.RangeSelection.Row >= 2 Then
                'create image with one virtual article 
                Dim ArticleImage As New ArticleDatabase.ArticlesImage
                Dim Article As New ArticleDatabase.ArticlesImage.ArticlesImg
                Article.DatabaseName = "VIRTUALARTICLE"
                Article.Path = 0
                ArticleImage.Articles.Add(Article)
                clundo.BeginTransaction(My.Resources.Resources.InsertVirtualArticle, Nothing, False)
                ' Row 0 inserts at row 2; otherwise the article goes below the selection, so a
                ' selection on row 4 inserts at row 5.
                Dim StartRow As Integer = If(wbView2.RangeSelection.Row = 0, 2, wbView2.RangeSelection.Row + 1)
                ' When the used range has only the two rows above the data, insertion always
                ' starts at row 2.
                If wbView2.ActiveWorksheet.UsedRange.RowCount = 2 Then StartRow = 2
                clundo.AddArticlesOrGroupsToGroup(CurrentGroupID, ArticleImage, StartRow, True)
                clundo.CommitTransaction(Nothing)
                MustBeStored = True
            End If
        Catch ex As Exception
            clundo.RollBackTransaction()
            Utility.MyError(ex, True)
        Finally
            ProtectWorkBooks()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Searches the reference column of the group sheet for the article's reference. In exact mode,
    ''' a miss under a narrowing filter switches to all sets and scans once more, then stops.
    ''' Otherwise it first resets the filter and the sort to Reference, then accepts the first
    ''' case-insensitive prefix match. If none is found, it shortens the reference by one character
    ''' and rescans.
    ''' </summary>
    Public Sub ShowRow(ByVal ArticleImg As ArticleDatabase.ArticlesImage.ArticlesImg, ByVal blob() As Byte, ByVal rowtype As QDAPI.Common.RowType, ByVal ExactMatch As Boolean)
        If Not ExactMatch Then
            If Filter <> My.Resources.Resources.SelectDatabase_Filter_AllSets Then
                cmbFilter.Text = My.Resources.Resources.SelectDatabase_Filter_AllSets
                Filter = cmbFilter.Text
                LoadListOfSets(-1, False)
            End If
            If SortColumnID <> "Reference" Or NormalSortColumnID <> "Reference" Then
                SortColumnID = "Reference"
                NormalSortColumnID = "Reference"
                SortGroups()
            End If
        End If
        Dim Row As Integer
        Dim RowPred As Integer = 0
        Do
            For Row = 2 To MaxRow
                ' The exact test compares cell text case-sensitively, and it wins over any prefix
                ' match found earlier in the same pass.
                If GroupSheet.Cells(Row, ColReference).Text = ArticleImg.Reference Then
                    If CurrentViewMode = ViewMode.EditCells Then
                        ' In edit mode, a failed consistency check abandons the move and leaves
                        ' the selection where it is.
                        If CheckConsistencyOfGroup(True, True, True) = ConsistencyResult.NOK Then
                            Exit Sub
                        End If
                    End If
                    ' The blob and row type are stored before the selection moves.
                    ShowBlob = blob
                    ShowRowType = rowtype
                    wbView1.RangeSelection = GroupSheet.Cells(Row, SortColumn)

                    ' The selection handler is called directly only when `Timer1` is not running
                    ' and a blob was supplied.
                    If Not Timer1.Enabled AndAlso ShowBlob IsNot Nothing Then
                        wbView1_RangeSelectionChanged(Nothing, Nothing)
                    End If

                    Exit Sub
                ElseIf Not ExactMatch AndAlso GroupSheet.Cells(Row, ColReference).Text.ToUpper.StartsWith(ArticleImg.Reference.ToUpper) Then
                    If RowPred = 0 Then RowPred = Row
                End If
            Next

            If ExactMatch Then
                If Filter <> My.Resources.Resources.SelectDatabase_Filter_AllSets Then
                    cmbFilter.Text = My.Resources.Resources.SelectDatabase_Filter_AllSets
                    Filter = cmbFilter.Text
                    LoadListOfSets(-1, False)
                Else
                    Exit Do
                End If
            Else
                If RowPred > 0 Then
                    wbView1.RangeSelection = GroupSheet.Cells(RowPred, SortColumn)
                    Exit Sub
                End If
                ' Each failed pass drops the last character, e.g. "ABC12" becomes "ABC1". The loop
                ' ends once a single character remains.
                If ArticleImg.Reference.Length > 1 Then
                    ArticleImg.Reference = ArticleImg.Reference.Substring(0, ArticleImg.Reference.Length - 1)
                Else
                    Exit Do
                End If
            End If
        Loop
    End Sub

    ''' <summary>
    ''' A negative ID, or an ID not found in the row-ID column, selects data row 2 if it exists. The
    ''' flag around the text assignments keeps `txtInput_TextChanged` from treating the copied text
    ''' as a search.
    ''' </summary>
    Public Sub ShowRow(ByVal RowID As Int64)
        If RowID < 0 Then
            If MaxRow >= 2 Then
                wbView1.RangeSelection = GroupSheet.Cells(2, SortColumn)
                TextChangingByProgram = True
                txtInput.Text = GroupSheet.Cells(2, SortColumn).Text
                TextChangingByProgram = False
            End If
        Else
            For Row As Int32 = 2 To MaxRow
                If GroupSheet.Cells(Row, ColRowID).Value = RowID Then
                    If CurrentViewMode = ViewMode.EditCells Then
                        ' A failed consistency check exits here without falling back to row 2.
                        If CheckConsistencyOfGroup(True, True, True) = ConsistencyResult.NOK Then
                            Exit Sub
                        End If
                    End If
                    wbView1.RangeSelection = GroupSheet.Cells(Row, SortColumn)
                    TextChangingByProgram = True
                    txtInput.Text = GroupSheet.Cells(Row, SortColumn).Text
                    TextChangingByProgram = False
                    Exit Sub
                End If
            Next
            If MaxRow >= 2 Then
                wbView1.RangeSelection = GroupSheet.Cells(2, SortColumn)
                TextChangingByProgram = True
                txtInput.Text = GroupSheet.Cells(2, SortColumn).Text
                TextChangingByProgram = False
            End If
        End If
    End Sub

    Public Function GetdatabaseName() As String
        Return CurrentDbase.fullpath
    End Function


    ''' <summary>
    ''' `OwnChangesBusy` is saved and restored in Finally, so a nested call hands back the caller's
    ''' value even on failure. If the database fails to open, the form is not shown and no row is
    ''' selected.
    ''' </summary>
    Public Function LoadGroups(ByVal databaseInfo As QDVDatabaseInfo, Optional ByVal RowID As Int64 = -1) As Boolean
        Dim SaveOwnChanges As Boolean = OwnChangesBusy
        Try
            OwnChangesBusy = True
            If OpenGroupDatabase(databaseInfo) Then
                Show()
                StoredRowID = RowID
                ShowRow(RowID)
                AdaptRibbon()
                Return True
            Else
                Return False
            End If
        Finally
            OwnChangesBusy = SaveOwnChanges
        End Try
    End Function

    ''' <summary>
    ''' Ends any pending cell edit first so the typed value is committed. When no groups are
    ''' collected yet, the active row is added, with argument 0 when overwriting and 1 otherwise.
    ''' </summary>
    Private Sub InsertGroups(ByVal Overwrite As Boolean)
        If wbView2.IsEditing Then
            wbView2.EndEdit()
        End If
        If GroupImage.Articles.Count = 0 Then
            GroupListAdd(wbView1.ActiveCell.Row, If(Overwrite, 0, 1))
        End If
        Dim MustClose As Boolean
        ' Handlers receive `MustClose` by reference; if one sets it, the selection is cancelled
        ' after the form is brought to the front.
        clSetManagement.raiseMyInsertGroups(Me, GroupImage, Overwrite, MustClose)
        BringToFront()
        If MustClose Then CancelSelection()
    End Sub

    ''' <summary>
    ''' Moves the sort column to the next visible column, wrapping from past `Maxcol` to
    ''' `ColQuantity + 1`. For example, with `Maxcol` = 10 and `ColQuantity` = 3, column 10 goes to
    ''' 4. If the loop comes back to the starting column, nothing changes.
    ''' </summary>
    Private Sub btnInput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInput.Click
        'select the next column
        Dim SaveSortColumn As Int32 = SortColumn
        Do
            SortColumn += 1
            If SortColumn > Maxcol Then
                SortColumn = ColQuantity + 1
            End If
            If SortColumn <> SaveSortColumn Then
                If Not GroupSheet.Cells(0, SortColumn).EntireColumn.Hidden Then
                    SortColumnID = VarInfoOnPosition(SortColumn)
                    NormalSortColumn = SortColumn
                    NormalSortColumnID = SortColumnID
                    ' A narrowing filter reloads the list of sets; otherwise the current list is
                    ' only re-sorted.
                    If Filter <> "" And Filter <> My.Resources.Resources.SelectDatabase_Filter_AllSets Then
                        LoadListOfSets(-1, True)
                    Else
                        SortGroups()
                    End If
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop While True
    End Sub

    ''' <summary>
    ''' Programmatic changes are ignored. Outside edit mode a lone space acts on the active row
    ''' instead of searching; any other text runs the incremental search.
    ''' </summary>
    Private Sub txtInput_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInput.TextChanged
        If Not TextChangingByProgram Then
            If CurrentViewMode <> ViewMode.EditCells And txtInput.Text = " " Then
                SelectOrUnselectGroup(wbView1.ActiveCell.Row, False)
                wbView1_MyEntireRowSelected(Nothing)
            Else
                AdaptSelection(txtInput.Text)
                If CurrentViewMode = ViewMode.EditCells Then
                    txtInput.Focus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does a case-insensitive prefix search down the sort column from row 2. In edit mode it
    ''' selects the single matching cell; otherwise it selects the whole row. With no match it falls
    ''' back to row 2, and an empty tag always matches row 2.
    ''' </summary>
    Private Sub AdaptSelection(ByVal tag As String)
        If CurrentViewMode = ViewMode.EditCells AndAlso CheckConsistencyOfGroup(True, True, True) = ConsistencyResult.NOK Then
            Exit Sub
        End If
        tag = tag.ToLower
        If MaxRow >= 2 Then
            For Row As Int32 = 2 To MaxRow
                If GroupSheet.Cells(Row, SortColumn).Text.ToLower.StartsWith(tag) Then
                    Dim rng As IRange = GroupSheet.Cells(Row, SortColumn)
                    If CurrentViewMode = ViewMode.EditCells Then
                        GroupSheet.WindowInfo.SetSelection(rng, rng, 0)
                    Else
                        wbView1.RangeSelection = rng.EntireRow
                    End If
                    Exit Sub
                End If
            Next
            If MaxRow >= 2 Then
                Dim rng As IRange = GroupSheet.Cells(2, SortColumn)
                If CurrentViewMode = ViewMode.EditCells Then
                    GroupSheet.WindowInfo.SetSelection(rng, rng, 0)
                Else
                    wbView1.RangeSelection = rng.EntireRow
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The label only reflects whether the node carries a tag; the node itself must not be Nothing.
    ''' </summary>
    Private Sub SetPanel2Text(ByVal node As System.Windows.Forms.TreeNode)
        If node.Tag IsNot Nothing Then
            lblPanel3Top.Text = My.Resources.Resources.GRP_ListOfArticles
        Else
            lblPanel3Top.Text = My.Resources.Resources.GRP_NoGroupSelected
        End If
    End Sub

End Class
