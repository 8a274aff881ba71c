' Implements the database-list side of a database selection dialog. It fills lwDatabases from a
' QDVDatabaseList filtered by type and formats each row, and its properties report the chosen
' database by reading whichever tab is active. The path number comes from the cmbPaths item text,
' which starts with a number and a dot; SelectedPathNo, SelectedFullPath and the Shown handler all
' build on it. Button handlers create, delete, inspect and open databases. Open either closes the
' dialog with OK or, while _addingFavoriteDb is set, adds the selection to the favorites tab and
' keeps the form open.
Imports System.IO
Imports LorsaTro.Data
Imports LorsaTro.Common

Partial Public Class frmSelectDatabase
    Inherits System.Windows.Forms.Form


    Public Property SelectPathMode() As Boolean
        Get
            Return _selectPathMode
        End Get
        Set(value As Boolean)
            _selectPathMode = value
            ' The type combo is hidden while picking a path and shown again when the mode is
            ' turned off.
            cmbTypes.Visible = Not value
        End Set
    End Property

    Private Sub frmSelectDatabase_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        BtnInfoPrefix.Dispose()
        BtnInfoPrefix1.Dispose()
        btnUp.Dispose()
        btnDown.Dispose()
    End Sub

    Private Sub frmSelectDatabase_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The path number is one-based and lwPaths is indexed from zero, so path 3 selects the
        ' third row of lwPaths.
        Dim idx As Integer = SelectedPathNo - 1
        SelectAndFocus(idx)
        ' Reapplies the last chosen sort column each time the form is shown. ColumnClickData flips
        ' the direction when the column is already sorted, so the direction depends on the state
        ' left by earlier sorts.
        Call ColumnClickData(lwDatabases, SortColumn)
    End Sub


    Public Sub SelectAndFocus(idx As Integer)
        ' Selects and focuses the path row first. When favorites exist, focus then moves to the
        ' first favorite, so that list ends up with keyboard focus.
        lwPaths.Items(idx).Selected = True
        lwPaths.Items(idx).Focused = True
        lwPaths.Focus()
        If lwFavorites.Items.Count > 0 Then
            lwFavorites.Items(0).Selected = True
            lwFavorites.Items(0).Focused = True
            lwFavorites.Focus()
        End If
    End Sub

    Public Property EstimateOptions As IEstimateOptions
        Get
            Return _estimateOptions
        End Get
        Set(value As IEstimateOptions)
            _estimateOptions = value
            ' With database settings allowed, both the favorites and sets-editor tabs are added if
            ' absent, so assigning the same options twice adds no duplicates. Clearing the options
            ' removes only the sets-editor tab; the favorites tab stays.
            If _estimateOptions IsNot Nothing AndAlso _estimateOptions.AllowDbaseSettings = True Then
                If TabControl.Contains(TabFavorite) = False Then
                    TabControl.TabPages.Add(TabFavorite)
                End If
                If TabControl.Contains(TabSetsEditor) = False Then
                    TabControl.TabPages.Add(TabSetsEditor)
                End If
            ElseIf _estimateOptions Is Nothing AndAlso TabControl.Contains(TabSetsEditor) Then
                TabControl.TabPages.Remove(TabSetsEditor)
            End If
            ' Runs after every assignment, whichever branch above was taken, so the options are
            ' always treated as not yet initialized.
            _estimateOptionsInitialized = False
        End Set
    End Property

    Public ReadOnly Property SelectedDatabase() As String
        Get
            ' The database tab stores the full file name in each row's Tag (set in
            ' SetListViewItem). The favorites tab stores a favorite string that must be resolved
            ' through FavoritesUtility to get the full name. Any other tab, or no selection, gives
            ' an empty string.
            If TabControl.SelectedTab Is TabDatabase AndAlso lwDatabases.SelectedItems.Count > 0 Then
                Return CStr(lwDatabases.SelectedItems(0).Tag)
            ElseIf TabControl.SelectedTab Is TabFavorite AndAlso lwFavorites.SelectedItems.Count > 0 Then
                Dim dbInfo As QDAPI.QDVDatabaseInfo = FavoritesUtility.GetDatabaseInfo(_myAPI, CStr(lwFavorites.SelectedItems(0).Tag))
                Return dbInfo.FullName
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property SelectedDatabaseInfo As QDAPI.QDVDatabaseInfo
        Get
            Return _selectedDatabaseInfo
        End Get
    End Property

    Public ReadOnly Property myPath() As Integer
        Get
            ' On the database tab the combo's path number is used. A favorite carries its own path
            ' number as text in its second column. The value -1 means there is nothing to report.
            If TabControl.SelectedTab Is TabDatabase Then
                Return SelectedPathNo
            ElseIf TabControl.SelectedTab Is TabFavorite AndAlso lwFavorites.SelectedItems.Count > 0 Then
                Return CInt(lwFavorites.SelectedItems(0).SubItems(1).Text)
            Else
                Return -1
            End If
        End Get
    End Property

    Public ReadOnly Property MyFileName() As String
        Get
            ' SelectedDatabase is re-evaluated on each read, so it may resolve a favorite twice
            ' here.
            If Not String.IsNullOrEmpty(SelectedDatabase) Then
                Return Path.GetFileName(SelectedDatabase)
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property TypeOfSelectedDatabase() As QDAPI.Common.DatabaseType
        Get
            If Not String.IsNullOrEmpty(SelectedDatabase) Then
                Return QDAPI.Common.GetDatabaseType(SelectedDatabase)
            Else
                ' -1 is cast to the enum as a "no selection" marker; it matches none of the
                ' database types tested elsewhere in this form.
                Return CType(-1, QDAPI.Common.DatabaseType)
            End If
        End Get
    End Property

    Public ReadOnly Property SelectedFullPathInPathLW() As String
        Get
            If lwPaths.SelectedItems.Count > 0 Then
                Return CStr(lwPaths.SelectedItems(0).Tag)
            Else
                Return ""
            End If
        End Get
    End Property

    Public Property SelectedPathNo() As Integer
        Get
            ' Takes the text before the first dot of the selected item, so an item such as "3.
            ' folder" yields 3.
            Return CInt(cmbPaths.SelectedItem.ToString.Split(New Char() {"."c})(0))
        End Get
        Set(value As Integer)
            Dim found As Boolean
            For idx As Integer = 0 To cmbPaths.Items.Count - 1
                ' Matching on the number followed by a dot keeps 1 from matching "12.". When no
                ' item matches, the first combo entry is chosen instead.
                If cmbPaths.Items(idx).ToString.StartsWith(value.ToString & ".") Then
                    cmbPaths.SelectedIndex = idx
                    found = True
                    Exit For
                End If
            Next
            If found = False Then
                cmbPaths.SelectedIndex = 0
            End If
        End Set
    End Property

    Public ReadOnly Property SelectedFullPath() As String
        Get
            Return _myAPI.GetDatabasePath(SelectedPathNo, False, False)
        End Get
    End Property

    ''' <summary>
    ''' Returns False when the new path equals the old one, or when the user declines to reuse an
    ''' already open database. Only databases not marked PermanentlyOpen trigger the Yes/No prompt,
    ''' whose default button is No. The branch is chosen from the type of the currently selected
    ''' database, not from NewDbfullPath.
    ''' </summary>
    Public Function DatabaseCanBeOpened(NewDbfullPath As String, OldDbfullPath As String) As Boolean
        If NewDbfullPath = OldDbfullPath Then
            MessageBox.Show(String.Format(My.Resources.SELECTDATABASE_MSGBOX_OPEN_CUR_WND, OldDbfullPath), My.Resources.SELECTDATABASE_MSGBOX_ALREADY_OPEN_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        ElseIf TypeOfSelectedDatabase = QDAPI.Common.DatabaseType.ARTICLE_DATABASE Then
            ' Stops at the first open article database whose path matches; the user's answer
            ' becomes the result.
            For Each dbase As QDAPI.ArticleDatabase In _myAPI.ArticleDatabases
                If NewDbfullPath = dbase.FullPathToDb AndAlso dbase.PermanentlyOpen = False Then
                    If MessageBox.Show(String.Format(My.Resources.SELECTDATABASE_MSGBOX_ALREADY_OPEN, dbase.DatabaseInfo.QdvDbPath.FriendlyName, Environment.NewLine), My.Resources.SELECTDATABASE_MSGBOX_ALREADY_OPEN_TITLE, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            Next
        ElseIf TypeOfSelectedDatabase = QDAPI.Common.DatabaseType.GROUP_DATABASE Then
            For Each dbase As QDAPI.GroupDatabase In _myAPI.GroupDatabases
                If NewDbfullPath = dbase.FullPathToDb AndAlso dbase.PermanentlyOpen = False Then
                    If MessageBox.Show(String.Format(My.Resources.SELECTDATABASE_MSGBOX_ALREADY_OPEN, dbase.DatabaseInfo.QdvDbPath.FriendlyName, Environment.NewLine), My.Resources.SELECTDATABASE_MSGBOX_ALREADY_OPEN_TITLE, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            Next
        End If
        ' Reached for an unmatched path, a type other than article or group, or when no open
        ' database matches.
        Return True
    End Function

    Private Sub FillDatabaseList(dbList As QDAPI.QDVDatabaseList)
        ' dbInfos is rebuilt from scratch; each type filter adds its whole category, and the
        ' combined list is then ordered by Name.
        dbInfos.Clear()
        If isArticleDatabaseFiltered() Then
            dbInfos.AddRange(dbList.ArticleDatabaseList)
        End If
        If isSetDatabaseFiltered() Then
            dbInfos.AddRange(dbList.SetDatabaseList)
        End If
        If isDescriptorFiltered() Then
            dbInfos.AddRange(dbList.DescriptorList)
        End If
        Dim query = From dbInfo In dbInfos Order By dbInfo.Name
        ' Items are collected first and added in one AddRange call rather than added one by one to
        ' the ListView.
        Dim itms As New List(Of ListViewItem)
        Dim sw As Integer = Utility.StartMeasurePerformance
        For Each dbInfo In query
            Dim item As New ListViewItem
            SetListViewItem(item, dbInfo)
            itms.Add(item)
        Next
        Utility.EndMeasurePerformance(sw, "All SetListViewItem", False)
        lwDatabases.Items.AddRange(itms.ToArray)
    End Sub

    Private Function AddNewItem(dbInfo As QDAPI.QDVDatabaseInfo) As ListViewItem
        ' Adds an empty row first, then fills it, so the new row appears at the end of the list
        ' until the next sort.
        Dim item As ListViewItem = lwDatabases.Items.Add("")
        SetListViewItem(item, dbInfo)
        Return item
    End Function

    Public Sub SetListViewItem(item As ListViewItem, dbInfo As QDAPI.QDVDatabaseInfo)
        ' hasExtendedData starts from whether the path is remote; a rebates header found below
        ' replaces it with its HasExternalRebates flag.
        Dim qdvDbPath As QDAPI.QdvDatabasePath = dbInfo.QdvDbPath
        Dim hasExtendedData As Boolean = dbInfo.QdvDbPath.RemotePath
        With item
            ' Clearing subitems lets an existing row be refilled without its columns being
            ' appended a second time.
            .SubItems.Clear()
            .Name = Path.GetFileNameWithoutExtension(dbInfo.FullName)
            ' The full file name in Tag is what SelectedDatabase returns for the database tab.
            .Tag = dbInfo.FullName
            .Text = dbInfo.Description

            ' The manufacturer name replaces the description only for article databases with a
            ' manufacturer code. A rebates connection must also exist, and a header must be found
            ' for the date and version parsed from the file name.
            If _conMgrRebates IsNot Nothing AndAlso dbInfo.QDVDatabaseType = QDAPI.Common.DatabaseType.ARTICLE_DATABASE AndAlso String.IsNullOrEmpty(dbInfo.RebatesManufacturerCode) = False Then
                Dim rebateHeader As QDAPI.RebatesHeader = QDAPI.Rebates.GetRebatesHeader(_conMgrRebates, dbInfo.RebatesManufacturerCode, qdvDbPath.DateFromFileName, qdvDbPath.VersionFromFileName, True)
                If rebateHeader IsNot Nothing Then
                    .Text = rebateHeader.ManufacturerName
                    hasExtendedData = rebateHeader.HasExternalRebates
                End If
            End If

            ' The numeric value of the database type doubles as the image index into the list's
            ' image list.
            .ImageIndex = CInt(dbInfo.QDVDatabaseType)
            ' A version above -1 fills the date, version, file name and rebate code columns.
            ' Otherwise only the file name column is filled, and the row still gets four subitems
            ' so the columns stay aligned.
            If dbInfo.DatabaseVersion > -1 Then
                .SubItems.Add(CStr(dbInfo.DatabaseDate))
                .SubItems.Add(CStr(dbInfo.DatabaseVersion))
                .SubItems.Add(Path.GetFileName(dbInfo.FullName))
                .SubItems.Add(dbInfo.RebatesManufacturerCode)
            Else
                .SubItems.AddRange(New String() {"", "", Path.GetFileName(dbInfo.FullName), ""})
            End If


            'now set the font for the title
            Dim myFontStyle As FontStyle = FontStyle.Regular
            Dim myFontSize As Single = lwDatabases.Font.Size
            ' Group databases are shown bold at size 10; other rows with extended data are shown
            ' italic at the list's own size. For example, a remote article database with no
            ' rebates header ends up italic, keeping hasExtendedData from RemotePath.
            If dbInfo.QDVDatabaseType = QDAPI.Common.DatabaseType.GROUP_DATABASE Then
                myFontStyle = FontStyle.Bold
                myFontSize = 10
            ElseIf hasExtendedData Then
                myFontStyle = myFontStyle Or FontStyle.Italic
            End If
            ' Rows that stay regular get no new Font object and keep the list's font.
            If myFontStyle <> FontStyle.Regular Then
                .Font = New Font(lwDatabases.Font.Name, myFontSize, myFontStyle)
            End If
        End With
    End Sub

    Private Sub SelectFirstDatabase()
        If lwDatabases.Items.Count > 0 Then
            lwDatabases.Items(0).Selected = True
            lwDatabases.Select()
        End If
        ' The database buttons are reset even when the list is empty.
        setDatabaseButtons(False)
    End Sub

    Private Sub SelectFirstFavoriteDatabase()
        If lwFavorites.Items.Count > 0 Then
            lwFavorites.Items(0).Selected = True
            lwFavorites.Focus()
        End If
        ' Favorite buttons are refreshed even when there is no favorite to select.
        setFavoriteButtons()
    End Sub

    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click
        If lwDatabases.SelectedItems.Count > 0 Then
            If Not _addingFavoriteDb Then
                ' Setting DialogResult on a modal form closes it, so the dialog closes only when
                ' the selected database info could be loaded.
                _selectedDatabaseInfo = getLoadedSelectedDatabaseInfo()
                If _selectedDatabaseInfo IsNot Nothing Then
                    Me.DialogResult = DialogResult.OK
                End If
            Else
                'this is only called from within Database Settings Form.  We don't want to close this form, but want to add a favorite and jump to the favorites tab
                lwFavorites.SelectedItems.Clear()
                Dim dBinfo As QDAPI.QDVDatabaseInfo = getLoadedSelectedDatabaseInfo()
                ' An existing favorite with the same favorite string is reused rather than added
                ' again. Passing IsNothing(_estimateOptions) tells AddFavoriteDb whether options
                ' are present.
                Dim item As ListViewItem = FindDatabase(lwFavorites, FavoritesUtility.GetFavoriteDatabaseString(dBinfo))
                If item Is Nothing Then
                    item = AddFavoriteDb(dBinfo, IsNothing(_estimateOptions))
                End If
                item.Selected = True
                item.EnsureVisible()
                setFavoriteButtons()
                TabControl.SelectedTab = TabFavorite
            End If
        End If

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnPath_Click(sender As Object, e As EventArgs) Handles btnPath.Click
        Try
            If lwPaths.SelectedItems.Count > 0 Then
                ' A typed path that differs from the selected row is saved directly. When the text
                ' is unchanged, a folder browser opens at the current path instead. Either way the
                ' paths are reloaded and lwPaths gets focus.
                If txtEnterPath.Text <> SelectedFullPathInPathLW Then
                    SavePath(txtEnterPath.Text)
                    LoadPaths(True)
                    lwPaths.Focus()
                Else
                    With New FolderBrowserDialog()
                        .RootFolder = Environment.SpecialFolder.Desktop
                        .SelectedPath = SelectedFullPathInPathLW
                        .Description = My.Resources.SetDatabasePathDialogDesc
                        .ShowNewFolderButton = True
                        If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                            SavePath(.SelectedPath)
                            LoadPaths(True)
                            lwPaths.Focus()
                        End If
                    End With
                End If
            End If
        Catch ex As Exception
            ' Any exception here is routed to Utility.MyError rather than left to end the dialog.
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Try
            If Not String.IsNullOrEmpty(SelectedDatabase) Then
                ' Article databases go through DeleteDatabaseDialog, which can also offer obsolete
                ' versions. Other types only get a plain Yes/No confirmation before deletion.
                If QDAPI.Common.GetDatabaseType(SelectedDatabase) = QDAPI.Common.DatabaseType.ARTICLE_DATABASE Then
                    Using dlg As DeleteDatabaseDialog = New DeleteDatabaseDialog(SelectedDatabase)
                    If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        If dlg.DeleteObsoleteDatabases Then
                            Dim list As List(Of String) = dlg.SelectedObsoleteDatabases
                            ' The confirmation shows how many obsolete files were picked. Each is
                            ' deleted in turn, and the same count is reported afterwards.
                            If MessageBox.Show(String.Format(My.Resources.DeleteNObsoleteDatabases, list.Count), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                                For Each obsoleteDb As String In list
                                    CommonUtility.SafeDeleteFile(obsoleteDb, True)
                                Next
                                MessageBox.Show(String.Format(My.Resources.NoObsoleteDatabasesDeleted, list.Count), "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                ' Reloads the listing for the current path, then selects the
                                ' newest remaining database with the dialog's base name, if it is
                                ' listed.
                                changePath(SelectedPathNo)
                                Dim latestDb As String = QDAPI.Common.GetLatestDatabaseInDirectory(dlg.BaseDbName)
                                Dim item As ListViewItem = FindDatabase(lwDatabases, latestDb)
                                If item IsNot Nothing Then
                                    item.Selected = True
                                    item.EnsureVisible()
                                End If
                            End If
                        Else
                            DeleteSelectedDatabase()
                        End If
                    End If
                    End Using
                Else
                    If MessageBox.Show(String.Format(My.Resources.ARTICLEDB_MSGBOX_DELETE_DB, SelectedDatabase), My.Resources.ARTICLEDB_MSGBOX_DELETE_DB_TITLE, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        DeleteSelectedDatabase()
                    End If
                End If
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub DeleteSelectedDatabase()
        Try
            ' The file is deleted before the row is removed because SelectedDatabase reads the
            ' selected row's Tag. Once the row is gone, the selection moves to the first database.
            CommonUtility.SafeDeleteFile(SelectedDatabase, True)
            lwDatabases.SelectedItems.Item(0).Remove()
            SelectFirstDatabase()
        Catch ex As Exception
            ' Any failure, in the delete or the row removal, gives the same generic message, and
            ' the row is left in place if the delete failed.
            MessageBox.Show(My.Resources.ARTICLEDB_MSGBOX_DELETE_FAILED, My.Resources.ARTICLEDB_MSGBOX_DELETE_FAILED_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        Try
            Dim dlg As New SaveFileDialog()
            With dlg
                .Title = My.Resources.ARTICLEDB_SaveFileDialog_TITLE
                ' The upper-cased name of _allowedDatabaseTypes is appended to the key, so the
                ' file filter resource is chosen per allowed type.
                .Filter = Utility.GetResourceString("ARTICLEDB_SaveFileDialog_FILTER_" & _allowedDatabaseTypes.ToString.ToUpper)
                .CheckPathExists = True
                .InitialDirectory = _currentDirectoryCmb

                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    ' Path number -1 is given because the new file is not tied to a configured
                    ' path entry.
                    Dim qdvDbPath As New QDAPI.QdvDatabasePath(-1, dlg.FileName)
                    ' The file extension decides the type: ".grp", in any case, creates a group
                    ' database, and anything else creates an article database.
                    If dlg.FileName.ToLower.EndsWith(".grp") Then
                        Utility.CreateGroupDataBase(qdvDbPath, True, _myAPI, Nothing)
                    Else
                        Utility.CreateArticleDatabase(qdvDbPath, True, _myAPI, Nothing)
                    End If
                    JustAddedDatabases.Add(dlg.FileName)
                    ' The list is updated only when the new file's folder equals
                    ' Path.GetDirectoryName of the initial directory. Otherwise the file is
                    ' created and recorded in JustAddedDatabases but no row is shown.
                    If Path.GetDirectoryName(dlg.FileName) = Path.GetDirectoryName(.InitialDirectory) Then
                        Dim itm As ListViewItem = FindDatabase(lwDatabases, dlg.FileName)
                        ' A row already listed under that file name is reused instead of adding a
                        ' duplicate.
                        If itm Is Nothing Then
                            itm = AddNewItem(QDAPI.Common.GetDatabaseInfo(dlg.FileName))
                        End If
                        itm.Selected = True
                        itm.EnsureVisible()
                        setDatabaseButtons(False)
                    End If
                End If
            End With
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub btnInfo_Click(sender As Object, e As EventArgs) Handles btnInfo.Click
        Try
            Using frm As New frmDatabaseInfo
                ' The info form receives the selected database's full path, which may be an empty
                ' string when nothing is selected.
                frm.DatabaseInfo = SelectedDatabase
                frm.ShowDialog()
            End Using
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub lwDatabases_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lwDatabases.ColumnClick
        ' The column is stored in SortColumn so the Shown handler can reapply the same sort.
        SortColumn = e.Column
        Call ColumnClickData(sender, SortColumn)
    End Sub

    Private Sub ColumnClickData(ByRef lw As ListView, column As Integer)
        Dim new_sorting_column_data As ColumnHeader = lw.Columns(column)
        Dim sort_order As SortOrder
        ' The sort direction is encoded in the header text. For example, a first click on "Name"
        ' gives ">>Name" (ascending). A second click sees ">>" and gives "<<Name" (descending). A
        ' third click no longer sees ">>" and returns to ">>Name".
        If m_SortingColumnData Is Nothing Then
            sort_order = SortOrder.Ascending
        Else
            ' See if this is the same column.
            If new_sorting_column_data.Equals(m_SortingColumnData) Then
                ' Same column. Switch the sort order.
                If m_SortingColumnData.Text.StartsWith(">>") Then
                    sort_order = SortOrder.Descending
                Else
                    sort_order = SortOrder.Ascending
                End If
            Else
                ' New column. Sort ascending.
                sort_order = SortOrder.Ascending
            End If

            ' Remove the old sort indicator.
            m_SortingColumnData.Text = m_SortingColumnData.Text.Substring(2)
        End If

        ' Display the new sort order.
        m_SortingColumnData = new_sorting_column_data
        If sort_order = SortOrder.Ascending Then
            m_SortingColumnData.Text = ">>" & m_SortingColumnData.Text
        Else
            m_SortingColumnData.Text = "<<" & m_SortingColumnData.Text
        End If

        ' Create a comparer.
        lw.ListViewItemSorter = New ListViewComparer(column, sort_order)

        ' Sort.
        lw.Sort()

        ' Set the alternate row background color
        Dim alt As Boolean
        ' Row colors are reassigned after every sort because the row order changes. Row 0 gets the
        ' window color, row 1 AliceBlue, and so on alternately.
        For i As Integer = 0 To lw.Items.Count - 1
            If (alt) Then
                lw.Items(i).BackColor = Color.AliceBlue
            Else
                lw.Items(i).BackColor = SystemColors.Window
            End If
            alt = Not alt
        Next
    End Sub

    Private Sub lwDatabases_DoubleClick(sender As Object, e As EventArgs) Handles lwDatabases.DoubleClick
        ' Double-clicking follows the same enabled state as the Open button, so it cannot open a
        ' database that the button would refuse.
        If btnOpen.Enabled Then
            Call btnOpen_Click(Nothing, EventArgs.Empty)
        End If
    End Sub


End Class
