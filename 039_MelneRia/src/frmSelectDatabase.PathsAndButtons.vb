' Lists the databases found in numbered database paths and manages those paths, favorites and
' prefix spreadsheet data for the selection form. LoadPaths reads path slots 1 to 100 into lwPaths
' and cmbPaths. Choosing a path in cmbPaths, with the arrow buttons or with Shift+Left/Right,
' raises the combo's index change, which calls changePath. changePath rebuilds lwDatabases, may
' upgrade the rebates store, and sets chkGeneral. The _loadingPaths flag keeps changePath from
' running while the combo is being refilled. The button-state helpers recompute which buttons are
' enabled from the current selections and SelectPathMode.
Imports LorsaTro.Data
Imports System.ComponentModel
Imports LorsaTro.Common
Imports SpreadsheetGear
Imports MelneRia.Utility
Imports LorsaTroAPI

Partial Public Class frmSelectDatabase
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds lwDatabases for slot pathNo in one of three ways. A full listing goes through a
    ''' rebates connection and QDVDatabaseList. A remote path that may not be opened gets one
    ''' "complete database" entry. A local path in SelectPathMode gets one "this directory" entry.
    ''' The Finally block always ends the list update and stops the waiting bar, even when loading
    ''' fails.
    ''' </summary>
    Private Sub changePath(ByVal pathNo As Integer)
        Dim isDBGeneral As Boolean = False
        Dim isDBConstructeur As Boolean = False
        Dim dir = ""
        Try
            ' BeginUpdate is matched by EndUpdate in Finally, so an exception part way through the
            ' fill still restores drawing of the list.
            lwDatabases.BeginUpdate()
            lwDatabases.Items.Clear()
            'Ajout modif prise en compte d un chemin distant
            dir = _myAPI.GetDatabasePath(pathNo, False, False)
            Dim qdvPath As New QDAPI.QdvDatabasePath(pathNo, dir)
            ' ModifiedPath is raised only when the directory differs from the one recorded last.
            ' The Prefix tab reads it to decide whether to enable its save and add buttons.
            If _currentDirectoryCmb <> dir Then
                _currentDirectoryCmb = dir
                Me.ModifiedPath = True
            End If
            ' An unset slot gives an empty dir, so nothing is loaded and the list stays empty. The
            ' selection and chkGeneral steps after this block still run.
            If Not String.IsNullOrEmpty(dir) Then
                _waitingBar.StartProcess(String.Format(My.Resources.LoadDataBasesInPathX, pathNo.ToString), 100, True, False, 5000)
                ' A full listing needs SelectPathMode off and either a local path or
                ' _allowOpeningOfRemoteDatabase set.
                If Not SelectPathMode AndAlso (Not QDAPI.QdvDatabasePath.IsRemotePath(dir) OrElse _allowOpeningOfRemoteDatabase) Then
                    ' A rebates connection is made for any remote path, and for a local path only
                    ' when the rebates file exists. Otherwise _conMgrRebates is cleared, which is
                    ' what the following steps test.
                    If QDAPI.QdvDatabasePath.IsRemotePath(qdvPath.FullPath) OrElse IO.File.Exists(QDAPI.Rebates.GetRebatesFileName(qdvPath.FullPath)) Then
                        _conMgrRebates = QDAPI.Common.GetConnectionManager(QDAPI.Rebates.GetRebatesFileName(qdvPath.FullPath), "")
                    Else
                        _conMgrRebates = Nothing
                    End If
                    ' If() gives the Using block an object in every case. With no rebates store, a
                    ' new SQLite ConnectionManager with an empty connection string is created only
                    ' to be passed to Load, and it is never opened here.
                    Using conMgrRebates = If(_conMgrRebates, New ConnectionManager(EProvider.SQLite, ""))
                        Dim databaseList As QDAPI.QDVDatabaseList
                        If _conMgrRebates IsNot Nothing Then
                            conMgrRebates.OpenConnection()
                            conMgrRebates.Properties.Add("QDV_SELECTDATABASEDIALOG", True)
                            If conMgrRebates.TableExists("Rebates") Then
                                ' The version is 0 when the settings table is missing. CInt turns
                                ' a missing #FILEVERSION# row (Nothing) into 0 as well. For
                                ' example, a stored value of 1 gives 1, which is below 2, so the
                                ' upgrade path runs.
                                Dim rebatesVersion = CInt(If(conMgrRebates.TableExists("Rebates_SettingsTable"), conMgrRebates.ExecuteScalar("select VariableValue from Rebates_SettingsTable where VariableName = '#FILEVERSION#'", Nothing), 0))
                                If rebatesVersion < 2 Then
                                    ' Only an upgradeable store is changed. A write-protected one
                                    ' only produces a warning, and the listing then continues on
                                    ' the old version.
                                    If conMgrRebates.IsUpgradeable Then
                                        ' Each preparation step swallows its own exception, so a
                                        ' failure to create the table or seed the row does not
                                        ' stop the upgrade attempt that follows.
                                        Try
                                            If Not conMgrRebates.TableExists("Rebates_SettingsTable") Then
                                                QDAPI.Common.CreateRebatesTable("Rebates_SettingsTable", conMgrRebates)
                                            End If
                                        Catch ex As Exception
                                        End Try
                                        Try
                                            ' Seeds #FILEVERSION# with 0 when the row is absent,
                                            ' so the version read by the upgrade has a row to
                                            ' find.
                                            If conMgrRebates.ExecuteScalar("select VariableValue from Rebates_SettingsTable where VariableName = '#FILEVERSION#'", Nothing) Is Nothing Then
                                                conMgrRebates.ExecuteNonQuery("insert into Rebates_SettingsTable (VariableName, VariableValue) values ('#FILEVERSION#', 0)")
                                            End If
                                        Catch ex As Exception
                                        End Try
                                        If rebatesVersion < 2 Then
                                            MessageBox.Show("Your Rebates database will be updated.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                            ' The information box is modal, so the upgrade starts
                                            ' only after the user closes it. The upgrade receives
                                            ' the version read above and the waiting bar for
                                            ' progress.
                                            QDAPI.Rebates.UpgradeRebatesFile(conMgrRebates, rebatesVersion, _waitingBar)
                                        End If
                                    Else
                                        MessageBox.Show("The Rebates database can not be updated due to write protection.", My.Resources.UPGRADE_Warning_Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    End If
                                End If
                            End If
                        End If
                        ' For a remote path, the field is cleared after the upgrade step. The
                        ' local conMgrRebates is still passed to Load below.
                        If QDAPI.QdvDatabasePath.IsRemotePath(qdvPath.FullPath) Then
                            _conMgrRebates = Nothing
                        End If
                        databaseList = New QDAPI.QDVDatabaseList
                        ' Load gets the connection (possibly the unopened placeholder), the
                        ' directory and the slot number. FillDatabaseList then turns the result
                        ' into list items.
                        databaseList.Load(conMgrRebates, dir, pathNo)

                        FillDatabaseList(databaseList)
                    End Using
                ElseIf qdvPath.RemotePath Then
                    Using conMgr = QDAPI.Common.GetConnectionManager(dir, "")
                        conMgr.OpenConnection()
                        If isArticleDatabaseFiltered() AndAlso conMgr.TableExists("Articles") Then
                            lwDatabases.Items.Add(My.Resources.CompleteDatabase).Tag = "*.qdb"
                        ElseIf isSetDatabaseFiltered() AndAlso conMgr.TableExists("Groups") Then
                            lwDatabases.Items.Add(My.Resources.CompleteDatabase).Tag = "*.grp"
                        End If
                    End Using

                Else
                    ' Adds a single placeholder whose tag is a wildcard. Any value of
                    ' _allowedDatabaseTypes other than Articles gives "*.grp".
                    lwDatabases.Items.Add(My.Resources.ThisDirectory).Tag = If(_allowedDatabaseTypes = EAllowedDatabaseTypes.Articles, "*.qdb", "*.grp")
                End If
            End If
            SelectFirstDatabase()
            ' Only the first item's tag is checked. An empty list leaves tagContent as "", so
            ' chkGeneral ends up enabled.
            Dim tagContent = ""
            If lwDatabases.Items.Count > 0 Then tagContent = lwDatabases.Items(0).Tag
            If tagContent.Contains("ProviderRemoteDatabaseServer") Then
                isDBGeneral = True
            End If
            If tagContent.Contains("ProviderRemoteDatabaseService") Then
                isDBConstructeur = True
            End If

            ' Either remote provider name in the tag disables chkGeneral and unchecks it.
            ' Otherwise chkGeneral is only enabled, and its checked state is left as it was.
            If isDBGeneral Or (isDBConstructeur) Then   ' Ajout initialisation bouton case a cocher General
                chkGeneral.Enabled = False
                chkGeneral.Checked = False
            Else
                chkGeneral.Enabled = True
            End If

        Catch ex As LorsaTro.Data.ExecuteQueryFailedException
            setDatabaseButtons(True)
            MessageBox.Show(My.Resources.LoadingOfPublishedDbasesFailed, My.Resources.General_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As System.IO.DirectoryNotFoundException
            setDatabaseButtons(True)
            MessageBox.Show(String.Format(My.Resources.ThePathIsNotAccessible, dir), My.Resources.General_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            setDatabaseButtons(True)
            MyError(ex, True)
        Finally
            lwDatabases.EndUpdate()
            _waitingBar.StopAllProcesses()
        End Try
    End Sub

    ''' <summary>
    ''' Wraps around: from index 0 it jumps to the last entry, so with 3 entries 0 goes to 2.
    ''' Setting SelectedIndex fires cmbPaths_SelectedIndexChanged, which reloads the databases.
    ''' </summary>
    Private Sub SelectPreviousAvailablePathNo()
        If cmbPaths.SelectedIndex = 0 Then
            cmbPaths.SelectedIndex = cmbPaths.Items.Count - 1
        Else
            cmbPaths.SelectedIndex -= 1
        End If
    End Sub

    ''' <summary>
    ''' Wraps around: from the last entry it goes back to index 0. The index change then reloads the
    ''' databases through the combo's event.
    ''' </summary>
    Private Sub SelectNextAvailablePathNo()
        If cmbPaths.SelectedIndex = (cmbPaths.Items.Count - 1) Then
            cmbPaths.SelectedIndex = 0
        Else
            cmbPaths.SelectedIndex += 1
        End If
    End Sub

    Private Sub setDatabaseButtons(ByVal isError As Boolean)
        Dim fullPath = SelectedFullPath
        ' And is not short-circuit, so both sides are evaluated. Either way the result is False
        ' whenever isError is True.
        Dim isDatabaseSelected = lwDatabases.SelectedItems.Count > 0 And Not isError
        Dim isRemoteDatabase = QDAPI.QdvDatabasePath.IsRemotePath(fullPath)
        btnOpen.Enabled = isDatabaseSelected
        ' Delete and Rename also require a local path and SelectPathMode off. New ignores the
        ' selection and depends on _allowNewDatabase, a known current directory and no error.
        btnDelete.Enabled = isDatabaseSelected AndAlso Not isRemoteDatabase AndAlso Not SelectPathMode
        btnInfo.Enabled = False
        btnNew.Enabled = _allowNewDatabase AndAlso Not isRemoteDatabase AndAlso Not isError AndAlso Not String.IsNullOrEmpty(_currentDirectoryCmb)
        btnRename.Enabled = isDatabaseSelected AndAlso Not isRemoteDatabase AndAlso Not SelectPathMode
    End Sub

    ''' <summary>
    ''' Sets the Path tab controls from the selected slot. The QdvDatabasePath built with slot 0 is
    ''' used only to parse the path string.
    ''' </summary>
    Private Sub setPathButtons()
        Dim fullPath = SelectedFullPathInPathLW
        Dim qdvPath As New QDAPI.QdvDatabasePath(0, fullPath)
        Dim pathSelected = Not String.IsNullOrEmpty(fullPath)
        txtEnterPath.Text = If(pathSelected, fullPath, "")
        btnRemovePath.Enabled = pathSelected
        ' With nothing selected, the three provider buttons and btnPath are enabled so a new path
        ' can be set, and Remove and the rebates editor are off. A local selection enables btnPath
        ' and disables ddDatabase.
        btnPath.Enabled = Not pathSelected OrElse (Not qdvPath.RemotePath)
        ddDatabase.Enabled = Not pathSelected OrElse qdvPath.RemotePath
        ' For a remote path, only the button for that path's own provider is enabled. The rebates
        ' editor depends on a live check for a Rebates table, which needs an open connection.
        If pathSelected AndAlso qdvPath.RemotePath Then
            btnSQLServer.Enabled = qdvPath.ProviderName = QDAPI.Common.RemoteDatabaseServerProviderName
            btnOracle.Enabled = qdvPath.ProviderName = QDAPI.Common.OracleServer
            btnWebServices.Enabled = qdvPath.ProviderName = QDAPI.Common.RemoteDatabaseServiceProviderName
            ' Finally restores the cursor if the connection fails. The exception then goes on to
            ' lwPaths_SelectedIndexChanged, which reports it.
            Try
                Cursor = Cursors.WaitCursor
                Using conMgr = QDAPI.Common.GetConnectionManager(fullPath, "")
                    conMgr.OpenConnection()
                    btnRebatesEditor.Enabled = conMgr.TableExists("Rebates")
                End Using
            Finally
                Cursor = Cursors.Default
            End Try
        Else
            btnRebatesEditor.Enabled = pathSelected
            btnSQLServer.Enabled = Not pathSelected
            btnOracle.Enabled = Not pathSelected
            btnWebServices.Enabled = Not pathSelected
        End If
    End Sub
    ' Valide bouton open et add dans zone select database
    Private Sub setOpenButton()
        Dim fullPath = SelectedFullPath
        Dim isDatabaseSelected = lwDatabases.SelectedItems.Count > 0
        Dim isRemoteDatabase = QDAPI.QdvDatabasePath.IsRemotePath(fullPath)
        btnOpen.Enabled = isDatabaseSelected
        ' In favorite-adding mode, the Open button takes btnAdd's caption, so pressing Open
        ' confirms the addition. Otherwise it goes back to the saved _btnOpenText.
        btnOpen.Text = If(_addingFavoriteDb, btnAdd.Text, _btnOpenText)

    End Sub


    ''' <summary>
    ''' All three filters read the integer Value of the StringIntegerPair selected in cmbTypes, so
    ''' an item must be selected.
    ''' </summary>
    Private Function isArticleDatabaseFiltered() As Boolean
        Select Case DirectCast(cmbTypes.SelectedItem, StringIntegerPair).Value
            Case 0, 1 ' 0 for "All" and 1 for "Articles"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Function isSetDatabaseFiltered() As Boolean
        Select Case DirectCast(cmbTypes.SelectedItem, StringIntegerPair).Value
            Case 0, 2 ' 0 for "All" and 2 for "Sets"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Accepts the same values, 0 and 2, as isSetDatabaseFiltered.
    ''' </summary>
    Private Function isDescriptorFiltered() As Boolean
        Select Case DirectCast(cmbTypes.SelectedItem, StringIntegerPair).Value
            Case 0, 2 ' 0 for "All" and 2 for "Sets"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' This handler has no Handles clause, so it runs only where it is attached with AddHandler.
    ''' </summary>
    Private Sub cmbTypes_SelectedIndexChanged(sender As Object, e As EventArgs)
        changePath(SelectedPathNo)
    End Sub


    ''' <summary>
    ''' Pre-fills the dialog from the selected slot's connection when that connection is not a file
    ''' database. Any parsing failure is ignored and the dialog opens blank. On OK, the new path is
    ''' written to the same slot and the path list is reloaded with its position kept.
    ''' </summary>
    Private Sub btnWebServices_Click(sender As Object, e As EventArgs) Handles btnWebServices.Click
        Try
            If lwPaths.SelectedItems.Count > 0 Then
                Dim tmpDialog As New AddConnectWebServices(QDAPI.Common.RemoteDatabaseServiceProviderName, _waitingBar, _myAPI)
                Try
                    Dim conMgr As LorsaTro.Data.ConnectionManager = QDAPI.Common.GetConnectionManager(SelectedFullPathInPathLW, "")
                    If conMgr IsNot Nothing AndAlso Not conMgr.IsFileDatabase Then
                        tmpDialog.ServerName = conMgr.ServerName
                        tmpDialog.DatabaseName = conMgr.DatabaseName
                        tmpDialog.Proxy = conMgr.Proxy
                        tmpDialog.UserName = conMgr.UserName
                        tmpDialog.Password = conMgr.Password
                    End If
                Catch ex As Exception
                    ' Just let conMgr be nothing
                End Try
                If tmpDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    ' The password goes through Crypto.EncryptData before it is embedded in the
                    ' path string that SavePath stores.
                    Dim qdvPath As New QDAPI.QdvDatabasePath(QDAPI.Common.RemoteDatabaseServiceProviderName, tmpDialog.ServerName, tmpDialog.DatabaseName, tmpDialog.UserName, LorsaTro.Common.Crypto.EncryptData(tmpDialog.Password), False, "", tmpDialog.Proxy)
                    SavePath(qdvPath.FullPath)
                    LoadPaths(True)
                    lwPaths.Focus()
                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Clearing writes an empty path into the slot. The row stays in lwPaths because LoadPaths
    ''' always builds 100 rows, but the slot drops out of cmbPaths.
    ''' </summary>
    Private Sub btnRemovePath_Click(sender As Object, e As EventArgs) Handles btnRemovePath.Click
        Try
            If lwPaths.SelectedItems.Count > 0 AndAlso
                    MessageBox.Show(My.Resources.DoYouWantToClearThisPath,
                                    My.Resources.ClearPath, MessageBoxButtons.YesNo, MessageBoxIcon.Question) =
                        System.Windows.Forms.DialogResult.Yes Then
                SavePath("")
                LoadPaths(True)
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' The slot number is parsed from the first selected lwPaths item, whose Text LoadPaths sets to
    ''' the slot number, so a selection is required. Settings are saved right away.
    ''' </summary>
    Private Sub SavePath(ByVal path As String)
        Dim pathNo = CInt(lwPaths.SelectedItems(0).Text)
        _myAPI.WriteDatabasePath(pathNo, path)
        _myAPI.SaveQDVSettings(False)
    End Sub

    ''' <summary>
    ''' _loadingPaths makes cmbPaths_SelectedIndexChanged ignore the Clear and Add calls, and is
    ''' reset in Finally. cmbPaths holds only slots that have a friendly name, so its index is not
    ''' the slot number. lwPaths always holds 100 rows at index slot minus 1.
    ''' </summary>
    Private Sub LoadPaths(restorePosition As Boolean)
        Dim selectedPathNo As Integer = -1
        Dim savedLvIndex As Integer = -1
        Try
            Me._loadingPaths = True
            If restorePosition Then
                ' This saves the combo index, not the slot number. After the reload it is passed
                ' through Utility.AllowedValue with bounds 0 and Count - 1.
                selectedPathNo = cmbPaths.SelectedIndex
                If lwPaths.SelectedIndices.Count > 0 Then
                    savedLvIndex = lwPaths.SelectedIndices(0)
                End If
            End If
            lwPaths.BeginUpdate()
            cmbPaths.Items.Clear()
            lwPaths.Items.Clear()
            For pathNo = 1 To 100
                Dim qdvPath As New QDAPI.QdvDatabasePath(pathNo, _myAPI.GetDatabasePath(pathNo, False, True))
                Dim path = qdvPath.FriendlyName
                If Not String.IsNullOrEmpty(path) Then cmbPaths.Items.Add(qdvPath.PathNo & ". " & path)
                Dim lvItem As New ListViewItem
                Dim insensitivePath = qdvPath.FullPath
                ' When the path contains both "<" and ">", the icon is chosen from the path read
                ' again with the last argument False.
                If qdvPath.FullPath.Contains("<") AndAlso qdvPath.FullPath.Contains(">") Then
                    insensitivePath = _myAPI.GetDatabasePath(pathNo, False, False)
                End If
                ' The first two characters pick the icon. An empty path sets no image, "Pr", "In"
                ' and "Or" give 2, a UNC path such as "\\server\share" gives 1, and anything else,
                ' such as "C:\Data", gives 0.
                Select Case Strings.Left(insensitivePath, 2)
                    Case ""
                    Case "Pr", "In", "Or" 'local
                        lvItem.ImageIndex = 2
                    Case "\\"  'réseau
                        lvItem.ImageIndex = 1
                    Case Else
                        lvItem.ImageIndex = 0
                End Select
                lvItem.Text = pathNo.ToString
                lvItem.Tag = qdvPath.FullPath
                Dim lsi1 As New ListViewItem.ListViewSubItem
                lsi1.Text = path
                Dim lsi2 As New ListViewItem.ListViewSubItem
                lsi2.Text = qdvPath.ProviderDisplayName
                lvItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {lsi1, lsi2})
                lwPaths.Items.Add(lvItem)
            Next
            ' Keeps the combo non-empty so that index 0 is always valid, using the placeholder
            ' "1.".
            If cmbPaths.Items.Count = 0 Then cmbPaths.Items.Add("1.")
            If restorePosition Then
                If selectedPathNo > -1 Then
                    cmbPaths.SelectedIndex = Utility.AllowedValue(selectedPathNo, 0, cmbPaths.Items.Count - 1)
                    ' changePath is called directly because _loadingPaths is still set and the
                    ' index-change event is ignored.
                    changePath(SelectedPathNo)
                End If
                ' lwPaths always has 100 rows, so the saved index still exists after the reload.
                If savedLvIndex > -1 Then
                    lwPaths.Items(savedLvIndex).Selected = True
                    lwPaths.Items(savedLvIndex).Focused = True
                    lwPaths.EnsureVisible(savedLvIndex)
                End If
            End If
        Finally
            lwPaths.EndUpdate()
            Me._loadingPaths = False
        End Try
    End Sub

    ''' <summary>
    ''' Closing either drop-down only starts Timer1.
    ''' </summary>
    Private Sub cmbPaths_DropDownClosed(sender As Object, e As EventArgs) Handles cmbPaths.DropDownClosed
        Timer1.Start()
    End Sub

    Private Sub cmbTypes_DropDownClosed(sender As Object, e As EventArgs) Handles cmbTypes.DropDownClosed
        Timer1.Start()
    End Sub

    Private Sub cmbPaths_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPaths.SelectedIndexChanged
        If Not Me._loadingPaths Then changePath(SelectedPathNo)
    End Sub

    Private Sub BtnDownPath_Click(sender As Object, e As EventArgs) Handles BtnDownPath.Click
        SelectNextAvailablePathNo()
    End Sub

    Private Sub BtnUpPath_Click(sender As Object, e As EventArgs) Handles BtnUpPath.Click
        SelectPreviousAvailablePathNo()
    End Sub

    ''' <summary>
    ''' Shift+Right and Shift+Left cycle through paths from the database list, with the same
    ''' wraparound as the arrow buttons.
    ''' </summary>
    Private Sub lwDatabases_KeyDown(sender As Object, e As KeyEventArgs) Handles lwDatabases.KeyDown
        If e.Shift Then
            Select Case e.KeyCode
                Case Keys.Right
                    SelectNextAvailablePathNo()
                Case Keys.Left
                    SelectPreviousAvailablePathNo()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Only the base name is typed. The folder and extension are kept, so renaming
    ''' "C:\DB\Parts.qdb" to "Tools" gives "C:\DB\Tools.qdb", which is then used to rebuild the list
    ''' item. A cancelled, empty or unchanged name does nothing.
    ''' </summary>
    Private Sub btnRename_Click(sender As Object, e As EventArgs) Handles btnRename.Click
        Try
            Dim selectedDatabase = Me.SelectedDatabase
            If Not String.IsNullOrEmpty(selectedDatabase) Then
                Dim oldDatabaseName As String = System.IO.Path.GetFileNameWithoutExtension(selectedDatabase)
                Dim newDatabaseName = InputBox(My.Resources.InputBox_TypeNewName,
                                               My.Resources.InputBox_TypeNewName_Title,
                                               oldDatabaseName)
                If Not String.IsNullOrEmpty(newDatabaseName) AndAlso oldDatabaseName <> newDatabaseName Then
                    If MessageBox.Show(
                            String.Format(My.Resources.MsgBox_RenameSelectedDatabase,
                                          newDatabaseName),
                            My.Resources.MsgBox_RenameSelectedDatabase_Title,
                            MessageBoxButtons.YesNo,
                            MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                        Dim newDatabaseFileName As String = newDatabaseName & IO.Path.GetExtension(selectedDatabase)
                        Dim newDatabaseFullName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(selectedDatabase), newDatabaseFileName)
                        ' RenameFile takes only the new file name, not a path. An IOException, for
                        ' example when the target exists, shows the file-exists message.
                        My.Computer.FileSystem.RenameFile(selectedDatabase, newDatabaseFileName)
                        SetListViewItem(lwDatabases.SelectedItems(0), QDAPI.QDVDatabaseList.CreateDatabaseInfo(newDatabaseFullName))
                    End If
                End If
            End If
        Catch ex As System.IO.IOException
            MessageBox.Show(My.Resources.MsgBox_FileAlreadyExists)
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Sub lwPaths_DoubleClick(sender As Object, e As EventArgs) Handles lwPaths.DoubleClick
        Dim path = SelectedFullPathInPathLW
        ' A remote path opens the connection dialog with the text before the first semicolon. An
        ' empty or local path acts like a click on btnPath.
        If Not String.IsNullOrEmpty(path) AndAlso QDAPI.QdvDatabasePath.IsRemotePath(path) Then
            ShowConnectionDialog(path.Substring(0, path.IndexOf(";")))
        Else
            btnPath_Click(Nothing, EventArgs.Empty)
        End If
    End Sub

    Private Sub lwPaths_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lwPaths.SelectedIndexChanged
        Try
            setPathButtons()
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Each tab sets its own AcceptButton, which is the button Enter activates. The Favorites,
    ''' Prefix and Sets editor tabs load the estimate options on first entry only.
    ''' </summary>
    Private Sub TabControl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl.SelectedIndexChanged
        Try
            Dim selectedTabPage = TabControl.SelectedTab
            If selectedTabPage Is TabDatabase Then
                setOpenButton()
                Me.AcceptButton = Me.btnOpen
                lwDatabases.[Select]()
            ElseIf selectedTabPage Is TabPath Then
                Me.AcceptButton = Me.btnPath
                lwPaths.[Select]()
            ElseIf selectedTabPage Is TabFavorite Then
                If Not _estimateOptionsInitialized Then LoadEstimateOptions()
                ' Entering Favorites ends adding mode. It restores TabPath at index 1 if btnAdd
                ' removed it, and clears _addingFavoriteDb.
                If Not TabControl.TabPages.Contains(TabPath) Then TabControl.TabPages.Insert(1, TabPath)
                _addingFavoriteDb = False
                Me.AcceptButton = btnOpenFavoriteDb
                lwFavorites.Focus()
            ElseIf selectedTabPage Is TabPrefix Then
                If Not _estimateOptionsInitialized Then LoadEstimateOptions()
                Dim pathNorg = SelectedPathNo
                BtnAddPrefix.Text = String.Format(My.Resources.Prefix_btnAddPrefix, pathNorg)
                If chkGeneral.Checked Then ' General
                    LblPrefix.Text = String.Format(My.Resources.Prefix_LblPrefixGeneral, pathNorg)
                    LblPrefix.ForeColor = Color.DarkRed
                Else  ' si non check buttons "General"
                    ' With chkGeneral unchecked and path 0 selected, falls back to the last used
                    ' path before building the label. BtnAddPrefix keeps the number read before
                    ' this fallback.
                    If pathNorg = 0 Then SelectedPathNo = _myAPI.LastUsedDatabasePathNo
                    LblPrefix.Text = String.Format(My.Resources.Prefix_LblPrefix, SelectedPathNo)
                    LblPrefix.ForeColor = Color.SteelBlue
                    ' The save and add buttons are enabled only after changePath has seen a
                    ' directory change. They are not disabled here.
                    If ModifiedPath Then
                        BtnSavePrefix.Enabled = True
                        BtnAddPrefix.Enabled = True
                    End If
                End If
                PrefixDerogation()
            ElseIf selectedTabPage Is TabSetsEditor Then
                If Not _estimateOptionsInitialized Then LoadEstimateOptions()
                ' The path is built by plain concatenation, so _currentDirectoryCmb must end with
                ' a separator for the file to be inside that folder.
                Dim derogateFilePath = _currentDirectoryCmb & "GeneralDerogate.xlsx"
                Try
                    Dim fileinfo = New IO.FileInfo(derogateFilePath)
                    Dim fileexist = fileinfo.Exists
                    Dim writeOK = fileinfo.IsReadOnly
                    ' chkGeneral is shown when the file is missing, or when it exists and is not
                    ' read-only. Any exception is swallowed, which leaves the previous visibility.
                    chkGeneral.Visible = (Not fileexist Or (fileexist And Not writeOK))
                    chkGeneral.Text = String.Format(My.Resources.Prefix_ChkGeneral, SelectedPathNo)
                Catch
                End Try
                Me.AcceptButton = Nothing
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Refuses once NBFavoriteDatabase favorites exist. Otherwise it enters adding mode by hiding
    ''' the Path and Sets editor tabs and switching to the Database tab, where setOpenButton
    ''' relabels Open.
    ''' </summary>
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        If lwFavorites.Items.Count >= NBFavoriteDatabase Then
            MdlCommonIXDAZA.MsgBox(My.Resources.CannotSetMoreThan10Dbases, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Exit Sub
        End If
        _addingFavoriteDb = True
        TabControl.TabPages.Remove(TabPath)
        TabControl.TabPages.Remove(TabSetsEditor)
        TabControl.SelectedTab = TabDatabase
    End Sub

    ''' <summary>
    ''' The first column shows the item count before adding, which is the new item's zero-based
    ''' position. Icons are 3 or 4 for standard favorites and 5 or 6 for user favorites. Table sets
    ''' also get a bold 10-point font.
    ''' </summary>
    Private Function AddFavoriteDb(ByVal dbInfo As QDAPI.QDVDatabaseInfo, Optional UserFavorite As Boolean = False) As ListViewItem
        Dim favoriteItem As ListViewItem = lwFavorites.Items.Add(lwFavorites.Items.Count)
        With favoriteItem
            .SubItems.Add(dbInfo.PathNo)
            .SubItems.Add(dbInfo.Description)
            .SubItems.Add(dbInfo.Name)
            .Tag = FavoritesUtility.GetFavoriteDatabaseString(dbInfo)
            .ImageIndex = If(UserFavorite, 5, 3)
            If dbInfo.QDVDatabaseType = QDAPI.Common.DatabaseType.IsTableSet Then
                .Font = New Font(lwFavorites.Font.Name, 10, FontStyle.Bold)
                .ImageIndex = If(UserFavorite, 6, 4)
            End If
        End With
        Return favoriteItem
    End Function

    Public ReadOnly Property SelectRemovePrefix() As Integer
        Get
            ' Takes the text after the first "#" in cmbRemovePrefix and reads its leading number
            ' with Val, so "X#12 abc" gives 12. The text must contain a "#".
            Return CInt(Val(cmbRemovePrefix.Text.Split("#"c)(1)))
        End Get
    End Property

    ''' <summary>
    ''' Reads the first sheet, with zero-based rows and columns, starting at row 1, so row 0 is
    ''' skipped. Reading stops at the first row whose column 2 is empty. Columns 0 to 6 fill
    ''' Derogation, Prefix, nbPath, Name, DateFile, Version and FullName.
    ''' </summary>
    Private Function Loadfile(ByVal FullPathNameFile As String) As List(Of PrefixXlsx)
        Dim listPrefixXlsx As New List(Of PrefixXlsx)
        Dim workbook As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook(FullPathNameFile)
        Try
        Dim worksheet As SpreadsheetGear.IWorksheet = workbook.Sheets(0)
        Dim cells As SpreadsheetGear.Advanced.Cells.IValues = worksheet
        Dim rowNo As Integer = 1
        While True
            Dim lineXlsx As New PrefixXlsx
            If IsNothing(cells.Item(rowNo, 2)) OrElse cells.Item(rowNo, 2).Text = "" Then Exit While
            If Not IsNothing(cells.Item(rowNo, 0)) Then lineXlsx.Derogation = cells.Item(rowNo, 0).Text
            If Not IsNothing(cells.Item(rowNo, 1)) Then lineXlsx.Prefix = cells.Item(rowNo, 1).Text
            ' CInt throws on non-numeric text in column 2, while Val on the Version column gives 0
            ' instead. The Finally block closes the workbook in either case.
            If Not IsNothing(cells.Item(rowNo, 2)) Then lineXlsx.nbPath = CInt(cells.Item(rowNo, 2).Text)
            If Not IsNothing(cells.Item(rowNo, 3)) Then lineXlsx.Name = cells.Item(rowNo, 3).Text
            If Not IsNothing(cells.Item(rowNo, 4)) Then lineXlsx.DateFile = cells.Item(rowNo, 4).Text
            If Not IsNothing(cells.Item(rowNo, 5)) Then lineXlsx.Version = Val(cells.Item(rowNo, 5).Text)
            If Not IsNothing(cells.Item(rowNo, 6)) Then lineXlsx.FullName = cells.Item(rowNo, 6).Text
            listPrefixXlsx.Add(lineXlsx)
            rowNo += 1
        End While
        Finally
            workbook.Close()
        End Try
        Return listPrefixXlsx
    End Function

    ''' <summary>
    ''' Merges each lwDatabases row into ListGeneralDerogate, matching on the name in the first
    ''' column. When a match exists, its Derogation is kept and the other fields are overwritten.
    ''' For duplicate names, Find and FindIndex both use the first match.
    ''' </summary>
    Private Sub GenerateGeneralDerogate(BrowserFromLocalExist As Boolean)
        For Each ks As ListViewItem In lwDatabases.Items
            Dim prefix As New PrefixXlsx
            Dim entry As New PrefixXlsx
            prefix = ListGeneralDerogate.Find(Function(g) g.Name = ks.SubItems(0).Text)
            If Not IsNothing(prefix) Then entry = prefix
            ' nbPath is the currently selected path number. Sub-items 1 to 4 map to DateFile,
            ' Version (through Val), FullName and Prefix.
            entry.nbPath = SelectedPathNo
            entry.Name = ks.SubItems(0).Text
            entry.DateFile = ks.SubItems(1).Text
            entry.Version = Val(ks.SubItems(2).Text)
            entry.FullName = ks.SubItems(3).Text
            entry.Prefix = ks.SubItems(4).Text
            ' A name not found is appended. A found one is written back at its index, so the list
            ' order does not change.
            If IsNothing(prefix) Then
                ListGeneralDerogate.Add(entry)
            Else
                Dim index = ListGeneralDerogate.FindIndex(Function(g) g.Name = ks.SubItems(0).Text)
                ListGeneralDerogate(index) = entry
            End If
        Next
    End Sub

End Class
