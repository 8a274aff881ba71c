' Manages two lists on the database selection form: a table of per-path prefix derogations kept in
' Excel workbooks, and an ordered list of favorite databases. For prefixes, PrefixDerogation loads
' the workbooks into ListGeneralDerogate and ListDatabasesPrefix, GenerateDatabasesPrefix merges
' them by path number, ShowListView renders the result, and SavePrefixList writes the list view
' back to disk and rebuilds the list from it. ModifiedPrefix is the shared dirty flag that drives
' the save button and the save prompt on close. For favorites, LoadEstimateOptions fills
' lwFavorites from settings and estimate options, and FormClosed writes the list and option check
' boxes back.
Option Explicit On

Imports System
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Collections.Generic

Partial Public Class frmSelectDatabase
    Inherits System.Windows.Forms.Form

#Region " Prefix Derogation "

    ''' <summary>
    ''' Merges each general derogation entry into ListDatabasesPrefix, matching on nbPath. A matched
    ''' entry keeps its own Derogation, but Prefix ends up as the general Prefix, or the general
    ''' Derogation when that is not empty. For example, a general item with nbPath 4, Prefix "A" and
    ''' Derogation "B" that matches an entry with Derogation "X" produces Derogation "X" and Prefix
    ''' "B".
    ''' </summary>
    Private Sub GenerateDatabasesPrefix(ByVal BrowserFromLocalExist As Boolean)
        For I = 0 To ListGeneralDerogate.Count - 1
            Dim WlItem As New PrefixXlsx
            Dim DbItemPrefix As New PrefixXlsx
            Dim GeneItem As PrefixXlsx = ListGeneralDerogate(I)

            ' Cherche dans la liste de préfixe la description
            Dim IndexPrefix = ListDatabasesPrefix.Find(Function(x) x.nbPath = GeneItem.nbPath)

            With DbItemPrefix
                .Derogation = If(Not IsNothing(IndexPrefix), IndexPrefix.Derogation, GeneItem.Derogation)
                .Prefix = If(Not IsNothing(IndexPrefix), IndexPrefix.Prefix, GeneItem.Prefix)
                .nbPath = GeneItem.nbPath
                .Name = GeneItem.Name
                .DateFile = GeneItem.DateFile
                .Version = GeneItem.Version
                .FullName = GeneItem.FullName
                .Prefix = GeneItem.Prefix
                If GeneItem.Derogation <> "" Then
                    .Prefix = GeneItem.Derogation
                End If
            End With
            ' An unmatched path number is appended as a new entry and always marks the prefix list
            ' as modified.
            If IsNothing(IndexPrefix) Then
                ListDatabasesPrefix.Add(DbItemPrefix)
                ModifiedPrefix = True
            Else
                ' A matched entry marks the list as modified only when CompareTo reports that the
                ' rebuilt record differs.
                If IndexPrefix.CompareTo(DbItemPrefix) <> 0 Then
                    ModifiedPrefix = True
                End If
                Dim PrefixIndex As Integer = ListDatabasesPrefix.FindIndex(Function(x) x.nbPath = GeneItem.nbPath)
                ' When the path numbers differ, the user is asked. Yes replaces the entry at
                ' PrefixIndex, and Cancel stops processing the remaining general items.
                If IndexPrefix.nbPath <> GeneItem.nbPath Then
                    Dim msg = MdlCommonIXDAZA.MsgBox(String.Format(My.Resources.DatabasePrefixExist, GeneItem.Name, IndexPrefix.nbPath, GeneItem.nbPath),
                        MsgBoxStyle.Question + MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore,
                        My.Resources.General_Question, 0)
                    If msg = MsgBoxResult.Yes Then
                        ListDatabasesPrefix(PrefixIndex) = DbItemPrefix
                    Else
                        If msg = MsgBoxResult.Cancel Then Exit For
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the list view from the sorted ListDatabasesPrefix. Column 0 holds Derogation and
    ''' subitems 1 to 6 hold the other fields, matching the column order that SavePrefixList reads
    ''' back.
    ''' </summary>
    Private Sub ShowListView()
        LwPrefix.Items.Clear()
        ListDatabasesPrefix.Sort()
        For Each ItemPrefix In ListDatabasesPrefix
            LwPrefix.Items.Add(ItemPrefix.Derogation).SubItems.AddRange(New String() {
                              ItemPrefix.Prefix,
                              CStr(ItemPrefix.nbPath),
                              ItemPrefix.Name,
                              ItemPrefix.DateFile,
                              CStr(ItemPrefix.Version),
                              ItemPrefix.FullName
                              })
        Next
        ' Row selection is deferred to Timer2, so it runs after the refilled list has been handled
        ' by the message loop.
        Timer2.Start()
    End Sub

    ''' <summary>
    ''' Fires once per ShowListView call. It selects and scrolls to the first row whose path number
    ''' column (subitem 2) equals SelectedPathNo, then stops the timer.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        If LwPrefix.Items.Count > 0 Then
            For Each WItem As ListViewItem In LwPrefix.Items
                ' Val reads the leading number from the cell text, so "12" matches SelectedPathNo
                ' 12, while text that does not begin with a number reads as 0.
                If Val(WItem.SubItems(2).Text) = SelectedPathNo Then
                    LwPrefix.Items(WItem.Index).Selected = True
                    LwPrefix.Items(WItem.Index).EnsureVisible()
                    LwPrefix.Focus()
                    Exit For
                End If
            Next
        End If
        Timer2.Stop()
    End Sub

    ''' <summary>
    ''' Makes sure an xlsx file exists at YourPath, creating an empty OpenXML workbook if it is
    ''' missing. Returns True on success, including when the file already existed. Returns False
    ''' after reporting an access error or any other exception.
    ''' </summary>
    Private Function CreateFileXlsx(ByVal YourPath As String) As Boolean
        Dim SelectedPath As Integer = SelectedPathNo
        Try
            _waitingBar.StartProcess(String.Format(My.Resources.Prefix_Save, SelectedPath.ToString), 100, True, False, 5000)

            Dim newFile As New FileInfo(YourPath)
            If Not newFile.Exists Then
                Dim TmpworkBook As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook()
                Try
                    TmpworkBook.SaveAs(YourPath, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
                Finally
                    TmpworkBook.Close()
                End Try
            End If
            ' The prefix list is flagged as modified even when no file had to be created.
            ModifiedPrefix = True
            Return True
        Catch uae As UnauthorizedAccessException
            _waitingBar.StopAllProcesses()
            MdlCommonIXDAZA.MsgBox(uae.Message, MsgBoxStyle.Critical, My.Resources.ErrorExclamation, 0)
            Return False
        Catch ex As Exception
            _waitingBar.StopAllProcesses()
            Utility.MyError(ex, True)
            Return False
        Finally
            _waitingBar.StopAllProcesses()
        End Try
    End Function

    ''' <summary>
    ''' Writes the rows of LwPrefix, not ListDatabasesPrefix, to the first sheet of the workbook at
    ''' YourPath, creating the file first if needed. ListDatabasesPrefix is then rebuilt from the
    ''' same rows, so label edits made in the view reach the in-memory list. Returns False on any
    ''' failure.
    ''' </summary>
    Private Function SavePrefixList(ByVal YourPath As String) As Boolean
        Dim SelectedPath As Integer = SelectedPathNo
        Dim workbook As SpreadsheetGear.IWorkbook = Nothing
        Try
            _waitingBar.StartProcess(String.Format(My.Resources.Prefix_Save, SelectedPath.ToString), 100, True, False, 5000)

            Dim newFile As New FileInfo(YourPath)
            If Not newFile.Exists Then
                Dim TmpworkBook As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook()
                Try
                    TmpworkBook.SaveAs(YourPath, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
                Finally
                    TmpworkBook.Close()
                End Try
            End If

            ' Write DataList
            workbook = SpreadsheetGear.Factory.GetWorkbook(YourPath)
            Dim worksheet = DirectCast(workbook.Sheets(0), SpreadsheetGear.IWorksheet)
            Dim values = DirectCast(worksheet, SpreadsheetGear.Advanced.Cells.IValues)

            ' Deletes columns A to G entirely, so rows left from an earlier, longer save do not
            ' survive under the new data.
            worksheet.Cells(0, 0, 0, 6).EntireColumn.Delete()

            values.SetText(0, 0, "Derogation")
            values.SetText(0, 1, "Prefix")
            values.SetText(0, 2, "N# Path")
            values.SetText(0, 3, "Name")
            values.SetText(0, 4, "Date")
            values.SetText(0, 5, "Version")
            values.SetText(0, 6, "FullName")

            ' The list is cleared and refilled row by row in list view order. Row 0 holds the
            ' headers, so data starts at IncrLine 1.
            ListDatabasesPrefix.Clear()
            Dim WlItem As New PrefixXlsx

            Dim IncrLine As Integer = 1
            For Each wItem As ListViewItem In LwPrefix.Items
                WlItem = New PrefixXlsx
                values.SetText(IncrLine, 0, wItem.Text)
                For I = 1 To 6
                    values.SetText(IncrLine, I, wItem.SubItems(I).Text)
                Next

                WlItem.Derogation = wItem.Text
                WlItem.Prefix = wItem.SubItems(1).Text
                ' CInt throws on non-numeric path or version text, and the general Catch below
                ' turns that into a False result.
                WlItem.nbPath = CInt(wItem.SubItems(2).Text)
                WlItem.Name = wItem.SubItems(3).Text
                WlItem.DateFile = wItem.SubItems(4).Text
                WlItem.Version = CInt(wItem.SubItems(5).Text)
                WlItem.FullName = wItem.SubItems(6).Text

                ListDatabasesPrefix.Add(WlItem)

                IncrLine += 1
            Next
            workbook.Save()
            workbook.Close()

            Return True
        Catch uae As UnauthorizedAccessException
            If workbook IsNot Nothing Then workbook.Close()
            _waitingBar.StopAllProcesses()
            MdlCommonIXDAZA.MsgBox(uae.Message, MsgBoxStyle.Critical, My.Resources.ErrorExclamation, 0)
            Return False
        Catch ex As Exception
            If workbook IsNot Nothing Then workbook.Close()
            _waitingBar.StopAllProcesses()
            Utility.MyError(ex, True)
            Return False
        Finally
            _waitingBar.StopAllProcesses()
        End Try
    End Function

    ''' <summary>
    ''' Fills the removal combo with a "?" placeholder at index 0, followed by one entry per
    ''' distinct path number.
    ''' </summary>
    Private Sub ButtonRemoveList()
        ' The anonymous type with a Key field makes Distinct compare by nbPath value.
        Dim oDistinct = ListDatabasesPrefix.Select(Function(c) New With {Key c.nbPath}).Distinct.ToList
        cmbRemovePrefix.Items.Clear()
        cmbRemovePrefix.Items.Add(String.Format(My.Resources.Prefix_btnRemovePrefix, "?"))
        For i As Integer = 0 To oDistinct.Count - 1
            ' The anonymous object's ToString gives text such as "{ nbPath = 3 }". Splitting on
            ' "=" takes " 3 }", and trimming the brace and spaces leaves "3".
            Dim o As String = oDistinct(i).ToString.Split("="c)(1).TrimEnd("}"c).Trim
            o = String.Format(My.Resources.Prefix_btnRemovePrefix, o)
            cmbRemovePrefix.Items.Add(o)
        Next
        cmbRemovePrefix.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Index 0 is the placeholder and does nothing. Any other choice, once confirmed, removes every
    ''' prefix entry with that path number, refreshes the view and drops the chosen combo entry.
    ''' </summary>
    Private Sub cmbRemovePrefix_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRemovePrefix.SelectedIndexChanged
        If cmbRemovePrefix.SelectedIndex > 0 Then
            If MdlCommonIXDAZA.MsgBox(
                String.Format(My.Resources.Prefix_Delete, SelectRemovePrefix.ToString, vbCrLf),
                MsgBoxStyle.Question + MsgBoxStyle.OkCancel, My.Resources.General_Msg_AreYouSure, MsgBoxResult.Ok) = MsgBoxResult.Ok Then
                ListDatabasesPrefix.RemoveAll(Function(x) x.nbPath = SelectRemovePrefix)
                ShowListView()
                ModifiedPrefix = True
                ' Removing the currently selected path's entries re-enables the add button, so
                ' those entries can be generated again.
                If SelectRemovePrefix = SelectedPathNo Then
                    BtnAddPrefix.Enabled = ModifiedPrefix
                End If
                cmbRemovePrefix.Items.RemoveAt(cmbRemovePrefix.SelectedIndex)
                BtnSavePrefix.Enabled = ModifiedPrefix
            End If
        End If
        ' Returning to the placeholder re-raises this event with index 0, which passes straight
        ' through.
        cmbRemovePrefix.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Only the first column (Derogation) can be label-edited. Any edit marks the list dirty and
    ''' enables saving.
    ''' </summary>
    Private Sub LwPrefix_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles LwPrefix.AfterLabelEdit
        ModifiedPrefix = True
        BtnSavePrefix.Enabled = ModifiedPrefix
    End Sub

    Private Sub SearchPrefix()
    End Sub

    ''' <summary>
    ''' Loads and displays prefix derogations in one of two modes. With chkGeneral checked, it edits
    ''' GeneralDerogate.xlsx from the current directory directly. Otherwise it works on the per-user
    ''' DatabasesPrefix.xlsx, which is seeded from the general file when missing, then merges the
    ''' general entries into it.
    ''' </summary>
    Private Sub PrefixDerogation()
        Dim SelectedPath As Integer = SelectedPathNo

        ' Récupère le nom du répertoire courant.
        Dim CurrentDirectory As String = _currentDirectoryCmb
        ' Get the pathname to GeneralDerogate from user selected source.
        ' Récupére le chemin du fichier GeneralDerogate choisit par l'utilisateur //
        Dim NameGeneralDerogate As String = CurrentDirectory & "GeneralDerogate.xlsx"
        ' Check existence of GeneralDerogate.
        ' Vérifie l'existence de GeneralDerogate //
        Dim GeneralDerogateFileExists As Boolean = (New System.IO.FileInfo(NameGeneralDerogate)).Exists
        ' Get the pathname to BrowserFromLocal from user selected source.
        Dim NameBrowserFromLocal As String = CurrentDirectory & "BrowserFromLocal.txt"
        ' Check existence of BrowserFromLocal.
        Dim BrowserFromLocalExist As Boolean = (New System.IO.FileInfo(NameBrowserFromLocal)).Exists

        ' Get the pathname to DatabasesPrefix from the user path.
        Dim CommonUserPath As String = _myAPI.GetUserPath()
        ' Swaps the "\common\" folder for "\Databases\" so the per-user prefix workbook sits
        ' beside the databases. Replace changes every occurrence in the path.
        If CommonUserPath.EndsWith("\common\") Then
            CommonUserPath = CommonUserPath.Replace("\common\", "\Databases\")
        End If
        Dim NameDatabasesPrefix As String = CommonUserPath & "DatabasesPrefix.xlsx"
        Dim NameOldDatabasesPrefix As String = CommonUserPath & "DatabasesPrefix.old"
        ' Check existence of DatabasesPrefix.
        Dim DatabasesPrefixExists As Boolean = (New System.IO.FileInfo(NameDatabasesPrefix)).Exists
        Dim OldDatabasesPrefixExists As Boolean = (New System.IO.FileInfo(NameOldDatabasesPrefix)).Exists

        ' Load GeneralDerogate and create it if not exist //
        ' Charge GeneralDerogate et le crée si non existant //
        If chkGeneral.Checked Then
            If Not GeneralDerogateFileExists Then
                CreateFileXlsx(NameGeneralDerogate)
            End If
            ' Load GeneralDerogate
            ListGeneralDerogate = Loadfile(NameGeneralDerogate)
            GenerateGeneralDerogate(BrowserFromLocalExist)
            ' Both fields now refer to the same List object, so edits through either name affect
            ' the other.
            ListDatabasesPrefix = ListGeneralDerogate
            ShowListView()
            ButtonRemoveList()
            BtnSavePrefix.Enabled = ModifiedPrefix
            ' General mode ends here and skips the per-user file entirely.
            Exit Sub
        Else
            ' Load GeneralDerogate
            If GeneralDerogateFileExists Then
                ListGeneralDerogate = Loadfile(NameGeneralDerogate)
            End If
        End If

        ' Transfer GeneralDerogate to DatabasesPrefix if not exist //
        ' Transfert GeneralDerogate vers DatabasesPrefix si n'existe pas //
        If Not DatabasesPrefixExists And GeneralDerogateFileExists Then
            ' A missing per-user file starts as a copy of the general file. It is created empty
            ' only when neither file exists.
            FileCopy(NameGeneralDerogate, NameDatabasesPrefix)
        ElseIf Not DatabasesPrefixExists And Not GeneralDerogateFileExists Then
            CreateFileXlsx(NameDatabasesPrefix)
        End If

        ' Load DatabasesPrefix
        ListDatabasesPrefix = Loadfile(NameDatabasesPrefix)

        ' BrowserFromLocalExist is passed through, but GenerateDatabasesPrefix does not read it.
        GenerateDatabasesPrefix(BrowserFromLocalExist)
        ShowListView()
        ButtonRemoveList()
        BtnSavePrefix.Enabled = ModifiedPrefix
    End Sub

    ''' <summary>
    ''' Switching modes empties the view. The list is reloaded later by whatever code reacts to
    ''' ModifiedPath.
    ''' </summary>
    Private Sub chkGeneral_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkGeneral.CheckedChanged
        LwPrefix.Items.Clear()
        ModifiedPath = True
    End Sub

    ''' <summary>
    ''' Regenerates the prefix entries, merges them and redisplays them. Saving is left to the user,
    ''' so the save button is enabled and the add button disabled.
    ''' </summary>
    Private Sub BtnAddPrefix_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAddPrefix.Click
        GenerateGeneralDerogate(chkGeneral.Checked)
        GenerateDatabasesPrefix(False)
        ShowListView()
        ButtonRemoveList()
        BtnAddPrefix.Enabled = False
        BtnSavePrefix.Enabled = True
    End Sub

    ''' <summary>
    ''' Saves the list view to the file for the current mode. ModifiedPrefix is cleared only when
    ''' the write succeeds, so a failed save keeps the save button enabled and the close prompt
    ''' active.
    ''' </summary>
    Private Sub BtnSavePrefix_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSavePrefix.Click
        Dim SelectedPath As Integer = SelectedPathNo
        Dim SaveFileXlsx As Boolean = True
        'Prefix Derogation File
        If chkGeneral.Checked Then
            ' Substring(3) drops the first three characters of the path combo text before the file
            ' name is appended, and throws if the text is shorter than three characters.
            Dim NameGeneralDerogate As String = cmbPaths.Text.Substring(3) & "GeneralDerogate.xlsx"
            SaveFileXlsx = SavePrefixList(NameGeneralDerogate)
        Else
            Dim CommonUserPath As String = _myAPI.GetUserPath()
            If CommonUserPath.EndsWith("\common\") Then
                CommonUserPath = CommonUserPath.Replace("\common\", "\Databases\")
            End If
            CommonUserPath = CommonUserPath & "DatabasesPrefix.xlsx"
            SaveFileXlsx = SavePrefixList(CommonUserPath)
        End If
        ' The confirmation appears only when the prefix tab is showing. The call from FormClosed,
        ' made on any other tab, therefore saves silently.
        If SaveFileXlsx And TabControl.SelectedTab Is TabPrefix Then
            MdlCommonIXDAZA.MsgBox(My.Resources.Prefix_SaveFile, MsgBoxStyle.Information, My.Resources.General_Information, 0)
        End If
        If SaveFileXlsx Then ModifiedPrefix = False
        BtnSavePrefix.Enabled = ModifiedPrefix
    End Sub

    ''' <summary>
    ''' Keeps the clicked column's header in m_SortingColumnPrefix, so the next click can tell
    ''' whether the same column was clicked again.
    ''' </summary>
    Private Sub lwPrefix_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles LwPrefix.ColumnClick
        SortColumn = e.Column
        Me.m_SortingColumnPrefix = ColumnClickPrefix(sender, SortColumn, m_SortingColumnPrefix)
    End Sub

    ''' <summary>
    ''' Marks the sort direction in the header text with "&gt;&gt;" for ascending and "&lt;&lt;" for
    ''' descending, sorts with ListViewComparer, then repaints alternating row backgrounds. For
    ''' example, clicking "Name" shows "&gt;&gt;Name" sorted ascending. Clicking it again sees
    ''' "&gt;&gt;", switches to descending, strips the marker and shows "&lt;&lt;Name". Returns the
    ''' header that now holds the marker.
    ''' </summary>
    Private Function ColumnClickPrefix(ByRef lw As ListView, ByVal column As Integer, ByRef SortingColumn As ColumnHeader) As ColumnHeader

        ' Get the new sorting column.
        Dim new_sorting_column As ColumnHeader = SortingColumn
        Dim Sort_Order As System.Windows.Forms.SortOrder
        Dim new_sort_column = lw.Columns(column)

        ' Determine the sort order.
        If new_sorting_column Is Nothing Then
            ' New column. Sort ascending.
            Sort_Order = System.Windows.Forms.SortOrder.Ascending
        Else
            ' See if this is the same column.
            If new_sort_column.Equals(new_sorting_column) Then
                ' Same column. Switch the sort order.
                If (new_sorting_column.Text).StartsWith(">>") Then
                    ' The header currently shows ">>" (ascending), so this click reverses the
                    ' order to descending.
                    Sort_Order = System.Windows.Forms.SortOrder.Descending
                Else
                    Sort_Order = System.Windows.Forms.SortOrder.Ascending
                End If
            Else
                ' New column. Sort ascending.
                Sort_Order = System.Windows.Forms.SortOrder.Ascending
            End If

            ' Remove the old sort indicator.
            new_sorting_column.Text =
                new_sorting_column.Text.Substring(2)
        End If

        ' Display the new sort order.
        new_sorting_column = new_sort_column
        ' Every path reaches this point with exactly one header marked, because the old marker was
        ' removed above before the new one is added.
        If Sort_Order = System.Windows.Forms.SortOrder.Ascending Then
            new_sorting_column.Text = ">>" & new_sorting_column.Text
        Else
            new_sorting_column.Text = "<<" & new_sorting_column.Text
        End If

        ' Create a comparer.
        lw.ListViewItemSorter = New ListViewComparer(column, Sort_Order)

        ' Sort.
        lw.Sort()

        ' Grise le fond une ligne sur deux
        Dim GriserFond As Boolean
        ' Rows at even indices get the window color and rows at odd indices get AliceBlue, counted
        ' after sorting so the stripes follow the new order.
        For I = 0 To lw.Items.Count - 1
            If GriserFond Then
                lw.Items.Item(I).BackColor = System.Drawing.Color.AliceBlue
            Else
                lw.Items.Item(I).BackColor = System.Drawing.SystemColors.Window
            End If
            GriserFond = Not GriserFond
        Next

        Return new_sorting_column
    End Function

#End Region ' Prefix Derogation '

#Region " My Code "

    ''' <summary>
    ''' Enables the open, remove and move buttons only when the favorites list has at least one row.
    ''' </summary>
    Private Sub setFavoriteButtons()
        Dim db = lwFavorites.Items.Count <> 0
        btnOpenFavoriteDb.Enabled = db
        btnRemove.Enabled = db
        btnUp.Enabled = db
        btnDown.Enabled = db
    End Sub

    ''' <summary>
    ''' Removes every selected favorite, renumbers the remaining rows, reselects the first one and
    ''' marks the list for saving on close.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Dim lwic As ListView.SelectedListViewItemCollection
        If lwFavorites.SelectedItems.Count > 0 Then
            lwic = lwFavorites.SelectedItems
            For Each o In lwic
                lwFavorites.Items.Remove(o)
            Next
            FixFavoritesPositions()
            SelectFirstFavoriteDatabase()
            ModifiedList = True
        End If
    End Sub

    ''' <summary>
    ''' A double-click opens the database only when the open button is enabled, so an empty list
    ''' does nothing.
    ''' </summary>
    Private Sub lwFavorite_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lwFavorites.DoubleClick
        If btnOpenFavoriteDb.Enabled = True Then btnOpenFavoriteDb_Click(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Setting DialogResult closes the modal dialog with OK. That happens only when a database
    ''' could be resolved, otherwise the form stays open.
    ''' </summary>
    Private Sub btnOpenFavoriteDb_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenFavoriteDb.Click
        _selectedDatabaseInfo = getLoadedSelectedDatabaseInfo()
        If _selectedDatabaseInfo IsNot Nothing Then
            DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Saves the chosen path number and settings, then writes back favorites and options only if
    ''' LoadEstimateOptions has completed. After that it offers to save unsaved prefix changes, and
    ''' it records the form size last.
    ''' </summary>
    Private Sub frmSelectDatabase_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        _myAPI.CommonSettings.LastDatabasePathNo = SelectedPathNo
        _myAPI.SaveIXDAZASettings(True)

        If _estimateOptionsInitialized Then
            ' User favorites are rewritten when the list was edited, or whenever there are no
            ' estimate options. The fast-access position is then reset to the first slot.
            If ModifiedList Or IsNothing(_estimateOptions) Then
                Settings.UserFavoriteDatabases = GetUserFavoriteDatabases()
                Settings.FastAccessPosition = 0
            End If
            AdaptFavoritesButtons()
        End If

        If _estimateOptionsInitialized AndAlso _estimateOptions IsNot Nothing Then
            With _estimateOptions
                .FavoriteDatabases = GetFavoriteDatabases()
                .InsertAsSet = chkInsertAsSet.Checked
                .MarkImportedGroup = chkMarkImportedGroup.Checked
                .InsertGroupTitle = chkInsertGroupTitle.Checked
                .InsertSubGroupTitle = chkInsertSubGroupTitle.Checked
                .DoNotBoldFaceTitlesOfSets = chkDoNotBoldFaceTitlesOfSets.Checked
                .Insert999999999WhenMissing = chkInsert999.Checked
                .Set999InMissingArticles = chk999InArticles.Checked
                .BlankRowsBetweenSets = chkBlankRowBetweenSets.Checked
            End With
        End If

        'Ask to save prefix change before closing
        If ModifiedPrefix Then
            If MdlCommonIXDAZA.MsgBox(My.Resources.DerogateFileModified,
                MsgBoxStyle.YesNo + MsgBoxStyle.Question,
                My.Resources.General_Question, 0) = MsgBoxResult.Yes Then
                ' The save handler is reused here. Because the form is closing, its confirmation
                ' appears only if the prefix tab was showing.
                Me.BtnSavePrefix_Click(sender, e)
            End If
        End If

        Settings.DatabaseListWidth = Me.Width
        Settings.DatabaseListHeight = Me.Height

    End Sub

    ''' <summary>
    ''' Restores the last used path number and opens the requested tab, but only if that tab page is
    ''' still in the TabControl.
    ''' </summary>
    Private Sub frmSelectDatabase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The database drop-down is disabled for editions before the first version-7 edition.
        If _myAPI.Mainform.Version < LorsaTro.Common.LicenseVersion.QDV7Versions.QDV7Version Then ddDatabase.Enabled = False
        SelectedPathNo = _myAPI.CommonSettings.LastDatabasePathNo
        Select Case TabToShow
            Case tabselect.Database
                If TabControl.TabPages.Contains(TabDatabase) Then TabControl.SelectedTab = TabDatabase
            Case tabselect.Path
                If TabControl.TabPages.Contains(TabPath) Then TabControl.SelectedTab = TabPath
            Case tabselect.Favorite
                If TabControl.TabPages.Contains(TabFavorite) Then TabControl.SelectedTab = TabFavorite
            Case tabselect.Prefix
                If TabControl.TabPages.Contains(TabPrefix) Then TabControl.SelectedTab = TabPrefix
            Case tabselect.Settings
                If TabControl.TabPages.Contains(TabSetsEditor) Then TabControl.SelectedTab = TabSetsEditor
        End Select

        ' The handler is attached here rather than declared with Handles, so combo changes made
        ' before this point do not reach it.
        AddHandler cmbTypes.SelectedIndexChanged, AddressOf cmbTypes_SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Moves the first selected favorite up one place. An item already at the top stays there, but
    ''' the list is still flagged as modified.
    ''' </summary>
    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        If Not String.IsNullOrEmpty(SelectedDatabase) Then
            Dim idx As Integer = lwFavorites.SelectedIndices(0)
            If idx > 0 Then
                MoveItemToPosition(idx, idx - 1)
            End If
            ModifiedList = True
        End If
    End Sub

    ''' <summary>
    ''' Mirror of btnUp_Click. The last row cannot move down.
    ''' </summary>
    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
        If Not String.IsNullOrEmpty(SelectedDatabase) Then
            Dim idx As Integer = lwFavorites.SelectedIndices(0)
            If idx < lwFavorites.Items.Count - 1 Then
                MoveItemToPosition(idx, idx + 1)
            End If
            ModifiedList = True
        End If
    End Sub

    ''' <summary>
    ''' Moves one row and renumbers the two rows whose positions changed. For example, moving index
    ''' 2 to 1 puts that item at 1 with text "1", and the item that was at 1 shifts to 2 and gets
    ''' text "2". Only adjacent moves keep all numbers correct, which is how the up and down buttons
    ''' call this.
    ''' </summary>
    Private Sub MoveItemToPosition(ByVal fromIdx As Integer, ByVal toIdx As Integer)
        lwFavorites.BeginUpdate()
        Dim lwi As ListViewItem = lwFavorites.Items(fromIdx)
        lwFavorites.Items.RemoveAt(fromIdx)
        lwFavorites.Items.Insert(toIdx, lwi)
        lwi.Selected = True
        lwi.Text = CStr(lwi.Index)
        lwFavorites.Items(fromIdx).Text = CStr(lwFavorites.Items(fromIdx).Index)
        lwFavorites.EndUpdate()
    End Sub

    ''' <summary>
    ''' Collects the Tag paths of rows whose image index is 3 or 4. These are the entries written to
    ''' the estimate options' favorite list.
    ''' </summary>
    Private Function GetFavoriteDatabases() As List(Of String)
        Dim l As New List(Of String)
        For Each lwi As ListViewItem In lwFavorites.Items
            If (lwi.ImageIndex = 3) Or (lwi.ImageIndex = 4) Then
                l.Add(CStr(lwi.Tag))
            End If
        Next
        Return l
    End Function

    ''' <summary>
    ''' Returns one slot per favorites row: the Tag path for rows with image index 5 or 6, otherwise
    ''' an empty string. It then pads with empty strings up to NBFavoriteDatabase. For example, 3
    ''' rows with NBFavoriteDatabase 10 give 3 slots plus 7 padded ones, 10 in all. With more rows
    ''' than NBFavoriteDatabase, no padding is added.
    ''' </summary>
    Private Function GetUserFavoriteDatabases() As List(Of String)
        Dim l As New List(Of String)(NBFavoriteDatabase - 1)
        For Each lwi As ListViewItem In lwFavorites.Items
            If (lwi.ImageIndex = 5) Or (lwi.ImageIndex = 6) Then
                l.Add(CStr(lwi.Tag))
            Else
                l.Add("")
            End If
        Next
        For i = l.Count + 1 To NBFavoriteDatabase
            l.Add("")
        Next
        Return l
    End Function

    ''' <summary>
    ''' True when any estimate-option favorite is longer than one character. Requires
    ''' _estimateOptions to be set.
    ''' </summary>
    Private Function IsRedButton() As Boolean
        Dim bResultat As Boolean = False
        If _estimateOptions.FavoriteDatabases.Count > 0 Then
            If Not IsNothing(_estimateOptions.FavoriteDatabases.Find(Function(value As String) value.Length > 1)) Then bResultat = True
        End If
        Return bResultat
    End Function

    ''' <summary>
    ''' Fills lwFavorites from the user favorite slots. A slot that does not resolve to a database
    ''' is filled from the next estimate-option favorite instead, without adding a database that is
    ''' already listed. The check boxes are then copied from the options. The initialized flag is
    ''' set last, so FormClosed writes back only after a complete load.
    ''' </summary>
    Private Sub LoadEstimateOptions()

        ' Load Favorites
        If Settings.UserFavoriteDatabases.Count = 0 Then Settings.UserFavoriteDatabases = GetUserFavoriteDatabases()

        Try
            lwFavorites.BeginUpdate()
            Dim OptionIndexFavorite As Integer = 0
            For Each Value In Settings.UserFavoriteDatabases
                Dim databaseInfo = FavoritesUtility.GetDatabaseInfo(_myAPI, Value)
                If databaseInfo IsNot Nothing Then
                    AddFavoriteDb(databaseInfo, True)
                Else
                    If Not IsNothing(_estimateOptions) Then
                        Dim nbDB As Integer = _estimateOptions.FavoriteDatabases.Count
                        If (nbDB > 0) Then
                            ' The index advances for each option entry tried, so an unresolved
                            ' one is skipped and the next empty slot takes the following entry.
                            If OptionIndexFavorite < nbDB Then
                                ' GetRange with a count of 1 yields a one-element list holding the
                                ' option entry at the current index.
                                Dim favoriteRange As List(Of String) = _estimateOptions.FavoriteDatabases.GetRange(OptionIndexFavorite, 1)

                                Dim databaseInfoOptions = FavoritesUtility.GetDatabaseInfo(_myAPI, favoriteRange(0))
                                If databaseInfoOptions IsNot Nothing Then

                                    ' Looks the resolved database up by its favorite string, so an
                                    ' option favorite already in the list is only selected and not
                                    ' added again.
                                    Dim WlItem As ListViewItem = FindDatabase(lwFavorites, FavoritesUtility.GetFavoriteDatabaseString(databaseInfoOptions))

                                    lwFavorites.SelectedItems.Clear()
                                    If WlItem Is Nothing Then
                                        WlItem = AddFavoriteDb(databaseInfoOptions, False)
                                    End If
                                    WlItem.Selected = True
                                    WlItem.EnsureVisible()

                                    setFavoriteButtons()

                                End If
                                OptionIndexFavorite += 1

                            End If
                        End If
                    End If
                End If
            Next
        Finally
            ' EndUpdate is in Finally, so drawing resumes even if resolving a favorite throws.
            lwFavorites.EndUpdate()
        End Try

        If _estimateOptions IsNot Nothing Then
            With _estimateOptions
                chkInsertAsSet.Checked = .InsertAsSet
                chkMarkImportedGroup.Checked = .MarkImportedGroup
                chkInsertGroupTitle.Checked = .InsertGroupTitle
                chkInsertSubGroupTitle.Checked = .InsertSubGroupTitle
                chkDoNotBoldFaceTitlesOfSets.Checked = .DoNotBoldFaceTitlesOfSets
                chkInsert999.Checked = .Insert999999999WhenMissing
                chk999InArticles.Checked = .Set999InMissingArticles
                chkBlankRowBetweenSets.Checked = .BlankRowsBetweenSets
                setSetsEditorButtons()
            End With
        End If
        SelectFirstFavoriteDatabase()
        _estimateOptionsInitialized = True

    End Sub

    ''' <summary>
    ''' Returns the first row whose Tag equals fullPath, or Nothing when no row matches. The
    ''' comparison uses the Object Tag against the string.
    ''' </summary>
    Private Function FindDatabase(ByVal lw As ListView, ByVal fullPath As String) As ListViewItem
        Dim lwiFound As ListViewItem = Nothing
        For i As Integer = 0 To lw.Items.Count - 1
            If lw.Items(i).Tag = fullPath Then
                lwiFound = lw.Items(i)
                Exit For
            End If
        Next
        Return lwiFound
    End Function

    ''' <summary>
    ''' Sets each row's text to its zero-based index, so after removals the numbers run 0, 1, 2
    ''' without gaps.
    ''' </summary>
    Private Sub FixFavoritesPositions()
        lwFavorites.BeginUpdate()
        For Each lwi As ListViewItem In lwFavorites.Items
            lwi.Text = CStr(lwi.Index)
        Next
        lwFavorites.EndUpdate()
    End Sub

#End Region ' My Code '

End Class
