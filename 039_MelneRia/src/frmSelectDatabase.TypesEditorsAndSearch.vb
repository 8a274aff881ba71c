' Holds the enums, editors, help, connection dialogs and search of the database-selection form.
' Opening a selected row goes through getLoadedSelectedDatabaseInfo: a .QDVDES file opens the
' description builder, and any other file is loaded through _myAPI. Server connections are edited
' in AddConnectionDialog, saved with SavePath and then shown again by LoadPaths. Search shares the
' field NextResearch: each change to TxbSearch makes WantedElement rebuild lwDatabases from
' dbInfos. ReturnRow then picks the first matching row at or after NextResearch, and F3 moves that
' start one row on. ListViewComparer and PrefixXlsx give the orderings for sorted lists and prefix
' entries.
Imports System.ComponentModel

Imports System.Windows.Forms
Imports QDAPI
Imports LorsaTro.Common
Imports System.IO

Partial Public Class frmSelectDatabase
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The last four names are aliases with the same values as the first four, from Database = 0 to
    ''' Prefix = 3, so Alldatabases and Database compare equal.
    ''' </summary>
    Public Enum tabselect
        Database
        Path
        Favorite
        Prefix
        Settings
        ' The names the estimate windows (part 037) use for the same tabs.
        Alldatabases = Database
        DatabasesPaths = Path
        FavoriteDatabases = Favorite
        SetPrefixDef = Prefix
    End Enum

    ''' <summary>
    ''' All = 0, Articles = 1 and Groups = 2. ArticleBasesAndGroupBases and FreeGroupDatabase are
    ''' equal to All, and Dbase and ONLY_QDB are equal to Articles, so a Case on the base name also
    ''' matches its aliases.
    ''' </summary>
    Public Enum EAllowedDatabaseTypes
        All
        Articles
        Groups
        ' The names the estimate windows (part 037) use for the same choices.
        ArticleBasesAndGroupBases = All
        FreeGroupDatabase = All
        Dbase = Articles
        ONLY_QDB = Articles
    End Enum

    Private Enum ESelectedDatabaseType
        All
        AllArticles
        AllSets
    End Enum


    ''' <summary>
    ''' Path carries a path number as text. For example "3" is resolved through GetDatabasePath(3,
    ''' False, False), and the builder is shown owned by MainForm. Setting DialogResult to Cancel
    ''' then ends this form without a selection, which closes it when it is shown modally.
    ''' </summary>
    Private Sub OpenDescriptionBuilder(ByVal Path As String, ByVal FileName As String)
        Dim PathNumber As Integer = 0
        ' Text that is not a number, such as "", makes CInt throw. The exception is swallowed and
        ' PathNumber stays 0, so no builder opens.
        Try
            PathNumber = CInt(Path)
        Catch ex As Exception

        End Try
        If (PathNumber <> 0) Then

            Dim FullPath As String = Me._myAPI.GetDatabasePath(PathNumber, False, False)
            Dim FN As New Description_Builder.frmDescriptionBuilder(FullPath, FileName, Me.MainForm)
            FN.Show(Me.MainForm)
            Me.DialogResult = DialogResult.Cancel
        End If

    End Sub

    ''' <summary>
    ''' AndAlso binds tighter than OrElse, so the test is (Database tab with a selected row) or
    ''' (Favorite tab with a selected row). A .QDVDES file or any other tab returns Nothing, and so
    ''' does an error after it has been reported.
    ''' </summary>
    Private Function getLoadedSelectedDatabaseInfo() As QDVDatabaseInfo
        Dim database As QDVDatabaseInfo = Nothing
        Try
            Me.Cursor = Cursors.WaitCursor
            If Me.TabControl.SelectedTab Is Me.TabDatabase AndAlso lwDatabases.SelectedItems.Count > 0 OrElse Me.TabControl.SelectedTab Is Me.TabFavorite AndAlso lwFavorites.SelectedItems.Count > 0 Then
                ' ToUpper makes the extension check ignore case, so "x.qdvdes" also opens the
                ' builder.
                If Path.GetExtension(MyFileName).ToUpper = ".QDVDES" Then
                    OpenDescriptionBuilder(CStr(myPath), MyFileName)
                Else
                    database = Me._myAPI.GetDatabaseInfo(Me.myPath, Me.MyFileName)
                    database.Load()
                End If
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
            ' Returning inside Catch still runs Finally, so the wait cursor is always reset.
            Return Nothing
        Finally
            Me.Cursor = Cursors.Default
        End Try
        Return database

    End Function

    ''' <summary>
    ''' For a local path with no rebates file, the user is asked before one is created, and
    ''' answering No leaves without opening the editor. A remote path skips the file check and opens
    ''' the editor at once.
    ''' </summary>
    Private Sub btnRebatesEditor_Click(sender As Object, e As EventArgs) Handles btnRebatesEditor.Click
        Try
            Cursor = Cursors.WaitCursor
            Dim FullPath As String = SelectedFullPathInPathLW
            If Not QdvDatabasePath.IsRemotePath(FullPath) Then
                If Not File.Exists(Rebates.GetRebatesFileName(FullPath)) Then
                    If MessageBox.Show(My.Resources.MsgBox_CreateRebateFile, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then

                        Return
                    End If
                    Common.CreateRebatesFile(FullPath, _waitingBar)
                End If
            End If
            Dim frmRebatesEditor As New frmRebateEditor(_myAPI, FullPath)
            frmRebatesEditor.Show()
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' The timer acts once: it moves focus to lwDatabases and stops itself, so it fires again only
    ''' after another Start.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        lwDatabases.Focus()
        Timer1.Stop()
    End Sub

    ''' <summary>
    ''' Changes the caption, icon and open button into a save action for articles or groups. All and
    ''' its aliases keep the form as designed.
    ''' </summary>
    Public Sub AdaptToRecordArticlesOrSets()
        Select Case _allowedDatabaseTypes
            Case EAllowedDatabaseTypes.Articles
                btnOpen.Text = My.Resources.Save
                Text = My.Resources.ContextMenu_RecordArticlesInDatabase
                Icon = My.Resources.enregistrer_article
            Case EAllowedDatabaseTypes.Groups
                btnOpen.Text = My.Resources.Save
                Text = My.Resources.ContextMenu_RecordGroup
                Icon = My.Resources.enregistrer_un_groupe
            Case EAllowedDatabaseTypes.All
        End Select
    End Sub

#Region "Maitrisez les pointeurs"
    ''' <summary>
    ''' The label sits to the left of the button with a 3 px gap, and its top is the button's height
    ''' plus 30 above the button's top. For a button at (200, 100) with height 20 and a label 150
    ''' wide, the label goes to (47, 50).
    ''' </summary>
    Private Sub btnInfo2_MouseHover(sender As Object, e As EventArgs) Handles btnInfo2.MouseHover
        Dim LblPoint As New Point()
        LblPoint.X = btnInfo2.Location.X - lblText3.Width - 3
        LblPoint.Y = btnInfo2.Location.Y - btnInfo2.Height - 30
        lblText3.Location = LblPoint
        lblText3.Visible = True
    End Sub
    Private Sub btnInfo2_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo2.MouseLeave
        lblText3.Visible = False
    End Sub


    Private Sub BtnInfoPrefix1_MouseHover(sender As Object, e As EventArgs) Handles BtnInfoPrefix1.MouseHover
        Dim LblPoint As New Point()
        LblPoint.X = BtnInfoPrefix1.Location.X - lblText1.Width - 3
        LblPoint.Y = BtnInfoPrefix1.Location.Y - BtnInfoPrefix1.Height - 30
        lblText1.Location = LblPoint
        lblText1.Visible = True
    End Sub
    Private Sub BtnInfoPrefix1_MouseLeave(sender As Object, e As EventArgs) Handles BtnInfoPrefix1.MouseLeave
        lblText1.Visible = False
    End Sub


    ''' <summary>
    ''' Unlike the other two info buttons, this label is placed 16 px below the button's top rather
    ''' than above it.
    ''' </summary>
    Private Sub BtnInfoPrefix_MouseHover(sender As Object, e As EventArgs) Handles BtnInfoPrefix.MouseHover
        Dim LblPoint As New Point()
        LblPoint.X = BtnInfoPrefix.Location.X - lblText.Width - 3
        LblPoint.Y = BtnInfoPrefix.Location.Y + 16
        lblText.Location = LblPoint
        lblText.Visible = True
    End Sub
    Private Sub BtnInfoPrefix_MouseLeave(sender As Object, e As EventArgs) Handles BtnInfoPrefix.MouseLeave
        lblText.Visible = False
    End Sub
#End Region

    ''' <summary>
    ''' Sub-group title stays enabled only while insert-as-set is off and the group title is checked.
    ''' Marking imported groups follows the group-title box.
    ''' </summary>
    Private Sub setSetsEditorButtons()
        ' The group title is locked while insert-as-set is on. chkInsertAsSet_CheckedChanged
        ' forces both title boxes checked in that case, so the locked boxes stay checked.
        chkInsertGroupTitle.Enabled = Not chkInsertAsSet.Checked
        chkInsertSubGroupTitle.Enabled = Not chkInsertAsSet.Checked AndAlso chkInsertGroupTitle.Checked
        chkMarkImportedGroup.Enabled = chkInsertGroupTitle.Checked
    End Sub

    ''' <summary>
    ''' Checking chkInsertGroupTitle here can fire chkInsertGroupTitles_CheckedChanged, which
    ''' enables the sub-group box. The two Enabled lines below run after it, so their values are the
    ''' ones that stay.
    ''' </summary>
    Private Sub chkInsertAsSet_CheckedChanged(sender As Object, e As EventArgs) Handles chkInsertAsSet.CheckedChanged
        If chkInsertAsSet.Checked Then
            chkInsertGroupTitle.Checked = True
            chkInsertSubGroupTitle.Checked = True
        End If

        chkInsertGroupTitle.Enabled = Not chkInsertAsSet.Checked
        chkInsertSubGroupTitle.Enabled = Not chkInsertAsSet.Checked

    End Sub

    ''' <summary>
    ''' Marking imported groups and the sub-group title both depend on a group title. Unchecking the
    ''' group title therefore clears and disables both of them.
    ''' </summary>
    Private Sub chkInsertGroupTitles_CheckedChanged(sender As Object, e As EventArgs) Handles chkInsertGroupTitle.CheckedChanged
        If Not chkInsertGroupTitle.Checked Then
            chkMarkImportedGroup.Checked = False
            chkInsertSubGroupTitle.Checked = False
        End If
        chkMarkImportedGroup.Enabled = chkInsertGroupTitle.Checked
        chkInsertSubGroupTitle.Enabled = chkInsertGroupTitle.Checked
    End Sub

    ''' <summary>
    ''' Each tab maps to one help topic. Any other tab shows no help, but the event is still marked
    ''' handled so it goes no further.
    ''' </summary>
    Private Sub frmSelectedDatabase_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        If Me.TabControl.SelectedTab Is Me.TabDatabase Then
            clHelp.GetHelp(Me, "define_manage_db_groups", "") ' Définir et gérer les groupes de bases de données
        ElseIf Me.TabControl.SelectedTab Is Me.TabPath Then
            clHelp.GetHelp(Me, "define_manage_db_groups", "") ' Définir et gérer les groupes de bases de données
        ElseIf Me.TabControl.SelectedTab Is Me.TabFavorite Then
            clHelp.GetHelp(Me, "favorite_databases", "")
        ElseIf Me.TabControl.SelectedTab Is Me.TabPrefix Then
            clHelp.GetHelp(Me, "prefixes", "")
        ElseIf Me.TabControl.SelectedTab Is Me.TabSetsEditor Then
            clHelp.GetHelp(Me, "open_database", "") ' ouvrir une base de données
        End If
        hlpevent.Handled = True
    End Sub

    Private Sub btnSQLServer_Click(sender As Object, e As EventArgs) Handles btnSQLServer.Click
        ShowConnectionDialog(Common.RemoteDatabaseServerProviderName)
    End Sub

    Private Sub btnOracle_Click(sender As Object, e As EventArgs) Handles btnOracle.Click
        ShowConnectionDialog(Common.OracleServer)
    End Sub

    ''' <summary>
    ''' Does nothing unless a row in lwPaths is selected. The dialog is prefilled from the selected
    ''' path's connection manager only when that path is a server database. Any failure while
    ''' prefilling is ignored, so the dialog still opens with empty fields.
    ''' </summary>
    Private Sub ShowConnectionDialog(providerName As String)
        Try
            If lwPaths.SelectedItems.Count > 0 Then
                Using dlg As New AddConnectionDialog(providerName, _waitingBar, _myAPI, btnRebatesEditor.Enabled)
                Try
                    Dim mgr As LorsaTro.Data.ConnectionManager = Common.GetConnectionManager(SelectedFullPathInPathLW, "")
                    If Not mgr Is Nothing AndAlso Not mgr.IsFileDatabase Then
                        dlg.ServerName = mgr.ServerName
                        dlg.DatabaseName = mgr.DatabaseName
                        dlg.WindowsAuthentication = mgr.WindowsAuthentication
                        dlg.UserName = mgr.UserName
                        dlg.Password = mgr.Password
                    End If
                Catch
                    ' ignore
                End Try

                If dlg.ShowDialog = DialogResult.OK Then
                    ' The password goes into the new path through Crypto.EncryptData. The path's
                    ' FullPath is what SavePath stores.
                    Dim path As New QdvDatabasePath(providerName, dlg.ServerName, dlg.DatabaseName,
                                                    dlg.UserName, Crypto.EncryptData(dlg.Password), dlg.WindowsAuthentication, "", "")
                    SavePath(path.FullPath)
                    LoadPaths(True)
                    lwPaths.Focus()
                End If
                End Using
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' A selected remote path marks the preview click handled and opens the connection dialog for
    ''' that path's provider instead. An empty or local path lets the click go on as usual.
    ''' </summary>
    Private Sub ddDatabase_PreviewMouseClick(sender As Object, e As Elegant.Ui.PreviewMouseEventArgs) Handles ddDatabase.PreviewMouseClick
        Try
            Dim fullPath As String = SelectedFullPathInPathLW
            Dim path As New QdvDatabasePath(0, fullPath)
            If Not String.IsNullOrEmpty(fullPath) AndAlso path.RemotePath Then
                e.Handled = True
                ShowConnectionDialog(path.ProviderName)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Depending on MainForm.IsGreyButton, either the grey favorites button is taken off MainForm's
    ''' disable list or the normal one is put on it.
    ''' </summary>
    Public Sub AdaptFavoritesButtons()
        If MainForm.IsGreyButton() Then
            MainForm.RemoveFromDisableList("ButtonOpenFavoriteDatabaseGrey")
        Else
            MainForm.AddToDisableList("ButtonOpenFavoriteDatabase")
        End If
    End Sub

    ''' <summary>
    ''' Orders ListView rows by the text of one column. It compares as numbers when both texts are
    ''' numeric, as dates when both are dates, and as text otherwise. Descending order swaps the
    ''' operands. For example, "9" and "10" sort as 9 before 10, where a text compare would put "10"
    ''' first.
    ''' </summary>
    Public Class ListViewComparer
        Implements System.Collections.IComparer

        Private m_ColumnNumber As Integer
        Private m_SortOrder As SortOrder

        Public Sub New(column_number As Integer, sort_order As SortOrder)
            m_ColumnNumber = column_number
            m_SortOrder = sort_order
        End Sub

        ' Comparer les éléments.
        Public Function Compare(x As Object, y As Object) As Integer _
            Implements System.Collections.IComparer.Compare
            Dim itemX As ListViewItem = DirectCast(x, ListViewItem)
            Dim itemY As ListViewItem = DirectCast(y, ListViewItem)

            ' Obtenir les sous-éléments à comparer.
            Dim stringX As String
            ' A row with fewer sub-items than the column index reads as "". For example, column 2
            ' on a row with two sub-items (indexes 0 and 1) compares as empty text.
            If itemX.SubItems.Count <= m_ColumnNumber Then
                stringX = ""
            Else
                stringX = itemX.SubItems(m_ColumnNumber).Text
            End If

            Dim stringY As String
            If itemY.SubItems.Count <= m_ColumnNumber Then
                stringY = ""
            Else
                stringY = itemY.SubItems(m_ColumnNumber).Text
            End If

            ' Comparer.
            If m_SortOrder = SortOrder.Ascending Then
                ' Comparer des nombres si cela est possible.
                If IsNumeric(stringX) And IsNumeric(stringY) Then
                    Return CDbl(stringX).CompareTo(CDbl(stringY))
                End If

                ' IsDate and Date.Parse both use the current culture, so which texts count as
                ' dates depends on the machine's regional settings.
                If IsDate(stringX) And IsDate(stringY) Then
                    Return Date.Parse(stringX).CompareTo(Date.Parse(stringY))
                End If

                ' A mixed pair such as "5" and "abc" reaches this point and is compared as text,
                ' culture-sensitive and case-sensitive.
                Return String.Compare(stringX, stringY)
            Else
                ' Comparer des nombres si cela est possible.
                If IsNumeric(stringX) And IsNumeric(stringY) Then
                    Return CDbl(stringY).CompareTo(CDbl(stringX))
                End If

                If IsDate(stringX) And IsDate(stringY) Then
                    Return Date.Parse(stringY).CompareTo(Date.Parse(stringX))
                End If

                ' Comparer dans l'ordre inverse.
                Return String.Compare(stringY, stringX)
            End If
        End Function
    End Class
#Region "Gestion des prefixes pour les distri"
    ''' <summary>
    ''' Prefix entries sort by nbPath first and then by Name. For example, (1, "B") comes before (2,
    ''' "A"), and (1, "A") comes before (1, "B"). The constructor sets the strings to "", so
    ''' CompareTo can call Name.CompareTo on a fresh instance.
    ''' </summary>
    Public Class PrefixXlsx
        Implements IComparable(Of PrefixXlsx)

        Public Property Derogation As String
        Public Property Prefix As String
        Public Property nbPath As Integer
        Public Property Name As String
        Public Property DateFile As String
        Public Property Version As Integer
        Public Property FullName As String
        Public Sub New()
            Me.Derogation = ""
            Me.Prefix = ""
            Me.Name = ""
            Me.FullName = ""
        End Sub

        Public Function CompareTo(ByVal other As PrefixXlsx) As Integer Implements IComparable(Of PrefixXlsx).CompareTo
            Dim comparer As Integer = Me.nbPath.CompareTo(other.nbPath)
            If comparer = 0 Then
                comparer = Name.CompareTo(other.Name)
            End If
            Return comparer
        End Function
    End Class

#End Region

    ''' <summary>
    ''' Selecting all of the text on focus, and on mouse click below, lets the next keystroke
    ''' replace the whole query.
    ''' </summary>
    Private Sub TxbSearch_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxbSearch.GotFocus

        ' __________ On récupère ici tout le texte de la textBox
        Me.TxbSearch.Select(0, TxbSearch.TextLength)

    End Sub

    ''' <summary>
    ''' This one handler serves lwDatabases, TxbSearch and btnInfo1. F3 moves the start one row past
    ''' the current hit and runs the search again. Setting HideSelection to False keeps the found
    ''' row highlighted while focus stays elsewhere.
    ''' </summary>
    Private Sub TxbSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles lwDatabases.KeyDown, TxbSearch.KeyDown, btnInfo1.KeyDown
        Select Case e.KeyCode
            Case Keys.F3
                NextResearch = NextResearch + 1
                TxbSearch_TextChanged(sender, e)
                lwDatabases.HideSelection = False
        End Select
    End Sub

    Private Sub TxbSearch_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TxbSearch.MouseClick
        Me.TxbSearch.Select(0, TxbSearch.TextLength)
    End Sub

    ''' <summary>
    ''' WantedElement clears the list and refills it, so the hit has to be selected again
    ''' afterwards. With three rows that all match and the hit at row 2, F3 sets NextResearch to 3.
    ''' That is at or past Count, so the scan wraps to row 0.
    ''' </summary>
    Private Sub TxbSearch_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxbSearch.TextChanged
        WantedElement()
        If NextResearch >= lwDatabases.Items.Count Then
            NextResearch = 0
        End If
        Dim nextLineFound As Integer = ReturnRow(Me.lwDatabases, TxbSearch.Text)
        ' A miss after a nonzero start resets the start to 0 and searches once more from the top.
        ' A miss from row 0 ends the recursion.
        If nextLineFound = -1 Then
            If NextResearch <> 0 Then
                NextResearch = 0
                TxbSearch_TextChanged(sender, e)
            End If
        Else
            lwDatabases.Items(nextLineFound).Selected = True
            lwDatabases.Items(nextLineFound).Focused = True
            lwDatabases.TopItem = lwDatabases.Items(nextLineFound)
            ' Keeping the hit's index means the next F3 starts one row after it.
            NextResearch = nextLineFound
        End If
    End Sub

    ''' <summary>
    ''' Scans lwDatabases from NextResearch to the end and returns the first index whose joined
    ''' sub-item text contains TxtSearch, ignoring case. It plays the asterisk sound and returns -1
    ''' when nothing is found. An empty query matches the first row scanned.
    ''' </summary>
    Public Function ReturnRow(ByVal Lview As ListView, ByVal TxtSearch As String) As Integer
        For i = NextResearch To lwDatabases.Items.Count - 1
            Dim Line As String = ""
            For k = 0 To lwDatabases.Items(i).SubItems.Count - 1
                Line = Line & " " & lwDatabases.Items(i).SubItems(k).Text
            Next
            ' Each sub-item is preceded by a space, so a query such as "A B" can match across the
            ' sub-items "A" and "B".
            If Line.ToUpper.Contains(TxtSearch.ToUpper) Then
                Return i
            End If
        Next
        My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
        Return -1
    End Function

    ''' <summary>
    ''' Same placement as BtnInfoPrefix: Label6 sits to the left of the button with a 3 px gap and
    ''' 16 px below its top.
    ''' </summary>
    Private Sub btnInfo1_MouseHover(sender As Object, e As EventArgs) Handles btnInfo1.MouseHover

        Dim LblPoint As New Point()
        LblPoint.X = btnInfo1.Location.X - Label6.Width - 3
        LblPoint.Y = btnInfo1.Location.Y + 16
        Label6.Location = LblPoint
        Label6.Visible = True
    End Sub

    Private Sub btnInfo1_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo1.MouseLeave

        Label6.Visible = False

    End Sub

    ''' <summary>
    ''' Restarts the search from the top and refilters the list without selecting any row.
    ''' </summary>
    Private Sub btnInfo1_Click(sender As Object, e As EventArgs) Handles btnInfo1.Click
        NextResearch = 0
        WantedElement()

    End Sub

    ''' <summary>
    ''' First stripes the rows, then paints every row whose joined text contains the query in
    ''' LightSteelBlue over its stripe. If no row matches, the asterisk sound plays.
    ''' </summary>
    Private Sub remplissage()
        lwDatabases.HideSelection = True
        Dim ExistFollow As Boolean
        Dim Direction As Boolean
        ' Direction starts False, so row 0 gets the window colour, row 1 AliceBlue, and so on
        ' alternately.
        For i = 0 To lwDatabases.Items.Count - 1

            If Direction Then
                lwDatabases.Items(i).BackColor = Color.AliceBlue
            Else
                lwDatabases.Items(i).BackColor = SystemColors.Window
            End If
            Direction = Not Direction
        Next
        For i = 0 To lwDatabases.Items.Count - 1
            Dim Line As String = ""
            For k = 0 To lwDatabases.Items(i).SubItems.Count - 1
                Line = Line & " " & lwDatabases.Items(i).SubItems(k).Text
            Next
            If Line.ToUpper.Contains(TxbSearch.Text.ToUpper) Then
                lwDatabases.Items(i).BackColor = Color.LightSteelBlue
                ExistFollow = True
            End If
        Next
        If ExistFollow = False Then
            My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds lwDatabases from dbInfos sorted by Name. Only entries whose Description or item
    ''' text contains the query, ignoring case, are kept, so an empty query keeps them all. The rows
    ''' are then striped in the same pattern as remplissage.
    ''' </summary>
    Private Sub WantedElement()
        Dim lwResult As New ListView
        Dim ExistFollow As Boolean
        Dim Direction As Boolean
        With lwDatabases
            .Items.Clear()
            Dim sortedInfos = From dbInfo As QDVDatabaseInfo In dbInfos Order By dbInfo.Name
            Dim lwItems As New List(Of ListViewItem)
            For Each info As QDVDatabaseInfo In sortedInfos
                Dim lwItem As New ListViewItem
                SetListViewItem(lwItem, info)
                If info.Description.ToUpper.Contains(TxbSearch.Text.ToUpper) Or lwItem.Text.ToUpper.Contains(TxbSearch.Text.ToUpper) Then
                    lwItems.Add(lwItem)
                    ExistFollow = True
                End If

            Next
            ' Matching rows are added in one AddRange after filtering, so the list keeps the Name
            ' order.
            lwDatabases.Items.AddRange(lwItems.ToArray())
        End With
        For i = 0 To lwDatabases.Items.Count - 1

            If Direction Then
                lwDatabases.Items(i).BackColor = Color.AliceBlue
            Else
                lwDatabases.Items(i).BackColor = SystemColors.Window
            End If
            Direction = Not Direction
        Next

        ' ExistFollow stays False only when no entry matched, and then the asterisk sound signals
        ' an empty result.
        If ExistFollow = False Then
            My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
        End If

    End Sub


End Class
