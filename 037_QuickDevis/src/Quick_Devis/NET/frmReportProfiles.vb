' Lets the user pick a report profile (.pfl) file from a list, in one of two modes chosen by the
' .dat name passed to the constructor: a recent list that can only be erased, or a preferred list
' where files can be added and removed. The constructor sets up the buttons for the mode, restores
' the saved window size and builds DefaultFolderForReports. Load then fills the ListView through
' RefreshListView, which ends by sorting through ColumnClick. Each edit goes through a new
' clRecentProfiles built on the matching .dat name, and FileNameList is then reloaded from its
' ProfileFiles. On OK the chosen full path is left in FileName, and Cancel empties it.
Imports System.IO
Imports LorsaTro.Common
Imports MelneRia

Namespace Quick_Devis.NET
Public Class frmReportProfiles
    ''' <summary>
    ''' INDIQUE LE TYPE DE SAUVEGARDE.
    ''' </summary>
    Public Enum NameFile
        ''' <summary>
        ''' SAUVEGARDE AUTOMATIQUE
        ''' </summary>
        Recent
        ''' <summary>
        ''' SAUVEGARDE MANUELLE.
        ''' </summary>
        Prefer
    End Enum

    ''' <summary>
    ''' Full path of the chosen profile, read by the caller after OK. It is taken from column 1 of
    ''' the selected item and reset to empty on Cancel.
    ''' </summary>
    Public FileName As String = ""
    Public Clear As Boolean = False
    ''' <summary>
    ''' Profile paths shown with an empty third column. After each edit it is replaced by
    ''' clRecentProfiles.ProfileFiles, so the view matches the .dat store.
    ''' </summary>
    Private FileNameList As List(Of String)
    ''' <summary>
    ''' Index of the column last clicked. RefreshListView sorts on it again, so a rebuild keeps the
    ''' user's sort column.
    ''' </summary>
    Private SortColumn As Integer = 0
    Private FileNameDat As String
    Private Settings As QDAPI.QDVSettingsMain
    ''' <summary>
    ''' Folders whose top-level .pfl files are listed as PROTECTED in preferred mode. The
    ''' constructor leaves at least one folder in it.
    ''' </summary>
    Private DefaultFolderForReports As New List(Of String)
    Private _NameFile As NameFile
    Private MyAPI As QDAPI.Common
    ''' <summary>
    ''' Only the exact, case-sensitive name RecentReportProfiles.dat selects recent mode. Any other
    ''' .dat name, including PreferReportProfiles.dat, gives Prefer.
    ''' </summary>
    Private Function MyNameFile() As NameFile
        If Me.FileNameDat = "RecentReportProfiles.dat" Then
            Return NameFile.Recent
        Else
            Return NameFile.Prefer
        End If
    End Function
    ''' <summary>
    ''' _FileName is the .dat name that fixes the mode. InitializeComponent must run before the
    ''' controls are set up below.
    ''' </summary>
    Public Sub New(MyAPI As QDAPI.Common, _FilenameList As List(Of String), _FileName As String)
        Me.MyAPI = MyAPI
        FileNameList = _FilenameList
        FileNameDat = _FileName
        InitializeComponent()

        ' The form opens at the mouse pointer. Its bounds are passed to ConstrainToScreen only
        ' after the saved size has been applied below.
        Me.Location = Cursor.Position
        Settings = MyAPI.QDVModuleSettings
        If MyNameFile() = NameFile.Recent Then
            btn1.Visible = True
            btn1.Text = My.Resources.General_Erase
            Btn2.Visible = False
            btnSelect.Enabled = False
            Me.Text = My.Resources.RecentReportProfiles
            Me.Icon = My.Resources.Recent_etat_16
        Else
            btnSelect.Enabled = False
            btn1.Visible = True
            btn1.Text = My.Resources.General_Add
            Btn2.Visible = True
            Btn2.Text = My.Resources.General_Erase
            Me.Text = My.Resources.StandardProfiles
            Me.Icon = My.Resources.Open_etat_16
        End If
        ' A value of -1 in the settings means no size was saved, so the designer size is kept.
        ' FormClosed writes the size back.
        Me.Width = If(Settings.ReportProfilesWidth <> -1, Settings.ReportProfilesWidth, Me.Width)
        Me.Height = If(Settings.ReportProfilesHeight <> -1, Settings.ReportProfilesHeight, Me.Height)
        Me.Bounds = CommonUtility.ConstrainToScreen(Me.Bounds)
        ' The .inf file lists one folder per line. Without it, the startup folder alone is used.
        Dim strAppPathDefaultFolderForReports As String = CommonUtility.ApplicationStartupPath() & "\" & "DefaultFolderForReports.inf"
        Dim FiInfo As New FileInfo(strAppPathDefaultFolderForReports)
        If FiInfo.Exists Then
            DefaultFolderForReports = ExtractPath(strAppPathDefaultFolderForReports)
        Else
            DefaultFolderForReports.Add(CommonUtility.ApplicationStartupPath())
        End If
        Try
            Dim FolderRemove As New List(Of String)
            ' ExtractPath gives each entry a trailing backslash, so FileInfo.Directory is the
            ' folder itself: C:\Profiles\ checks C:\Profiles. Missing folders are collected first
            ' and removed after the loop, because a List cannot change while it is being
            ' enumerated.
            For Each Directory As String In DefaultFolderForReports
                Dim FiInfo1 As New FileInfo(Directory)
                If Not FiInfo1.Directory.Exists Then
                    FolderRemove.Add(Directory)
                End If
            Next
            For Each BadDirectory As String In FolderRemove
                DefaultFolderForReports.Remove(BadDirectory)
            Next
            ' If every listed folder is gone, the startup folder is used instead, so
            ' RefreshListView has at least one folder to scan.
            If DefaultFolderForReports.Count = 0 Then
                DefaultFolderForReports.Add(CommonUtility.ApplicationStartupPath())
            End If
        Catch ex As Exception
            ' Any failure during the checks keeps the list as far as it got and adds the startup
            ' folder as well.
            DefaultFolderForReports.Add(CommonUtility.ApplicationStartupPath())
        End Try



    End Sub
    Private Sub frmInsertColumns_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Settings.ReportProfilesWidth = Me.Width
        Settings.ReportProfilesHeight = Me.Height
    End Sub
    ''' <summary>
    ''' Reads lines until the first empty line or the end of the file; ReadLine returns Nothing at
    ''' the end, and Nothing = "" is True in VB. Each path is given a trailing backslash, so
    ''' "C:\Reports" and "C:\Reports\" both become "C:\Reports\". If reading fails, the startup path
    ''' is appended to whatever was read, and Finally returns the list in every case.
    ''' </summary>
    Private Function ExtractPath(ByVal AppPathDefaultFolderForReports As String) As List(Of String)
        Dim DefaultFolderForReports As New List(Of String)
        Try
            Using sr As StreamReader = New StreamReader(AppPathDefaultFolderForReports)
                Do
                    Dim ExtractPth As String
                    ExtractPth = sr.ReadLine
                    If ExtractPth = "" Then
                        Exit Do
                    Else
                        If ExtractPth.Last = "\" Then
                            DefaultFolderForReports.Add(ExtractPth)
                        Else
                            DefaultFolderForReports.Add(ExtractPth & "\")
                        End If
                    End If
                Loop
            End Using
        Catch ex As Exception
            DefaultFolderForReports.Add(CommonUtility.ApplicationStartupPath())
        Finally
            ExtractPath = DefaultFolderForReports
        End Try
    End Function
    Private Sub frmReportProfiles_Load(sender As Object, e As EventArgs) Handles Me.Load
        RefreshListView()
    End Sub
    ''' <summary>
    ''' Column 1 holds the full path. A path that no longer exists can be dropped from the .dat
    ''' store and from the view after confirmation, and the form then stays open.
    ''' </summary>
    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        Dim FichierListe As ListViewItem
        If Not IsNothing(ListView1.SelectedItems) Then
            If ListView1.SelectedItems.Count > 0 Then
                FichierListe = Me.ListView1.SelectedItems.Item(0)
                FileName = FichierListe.SubItems(1).Text
                If File.Exists(FileName) Then
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                Else
                    If MsgBox(My.Resources.TheSelectedFileDoesNotLongerExist,
                              MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question,
                              MsgBoxResult.No) = MsgBoxResult.Yes Then
                        'SUPRESSION DE LA LISTE ET DU FICHIER INI CORRESPONDANT.
                        Me.FileNameList.Remove(FichierListe.SubItems(1).Text)
                        Dim NomFichier As String = ""
                        If MyNameFile() = NameFile.Recent Then
                            NomFichier = "RecentReportProfiles.dat"
                        Else
                            NomFichier = "PreferReportProfiles.dat"
                        End If
                        ' The .dat name is rebuilt from the mode, so the delete goes to the same
                        ' store the list came from.
                        Dim ListRap As New clRecentProfiles(MyAPI, NomFichier)
                        ListRap.ProfileDelete(FichierListe.SubItems(1).Text)
                        Me.FileNameList = ListRap.ProfileFiles
                        Me.ListView1.Items.Remove(FichierListe)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' In recent mode this button erases the whole store after confirmation. In preferred mode it
    ''' adds one or more .pfl files picked in a dialog.
    ''' </summary>
    Private Sub btn1_Click(sender As Object, e As EventArgs) Handles btn1.Click
        Dim Result As MsgBoxResult
        If MyNameFile() = NameFile.Recent Then
            Result = MsgBox(My.Resources.ClearProfileList,
                  MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question, CType(0, MsgBoxResult))

            If Result = MsgBoxResult.Yes Then
                Dim NomFichier As String = "RecentReportProfiles.dat"
                Dim rap = New clRecentProfiles(MyAPI, NomFichier)
                rap.ProfileErase()
                Me.ListView1.Items.Clear()
                Me.FileNameList = rap.ProfileFiles
            End If
        Else
            Dim OpenDialog As New OpenFileDialog
            With OpenDialog
                .Title = My.Resources.LoadReportProfile
                Dim FileType As String = My.Resources.ReportProfiles & " (*.pfl)|*.pfl"

                .Filter = FileType

                .Multiselect = True
                ' The last folder used is kept in Settings.DirProfiles and opened again next time.
                If Settings.DirProfiles <> "" Then .InitialDirectory = Settings.DirProfiles
            End With
            Dim NomFichier As String = "PreferReportProfiles.dat"
            Dim rap = New clRecentProfiles(MyAPI, NomFichier)
            With OpenDialog
                Dim dlgResult As DialogResult = OpenDialog.ShowDialog
                If dlgResult = Windows.Forms.DialogResult.OK Then
                    For Each Fichier In OpenDialog.FileNames
                        Try
                            If OpenDialog.FileName = "" Then Exit Sub

                            If Path.GetDirectoryName(Fichier) <> "" Then Settings.DirProfiles = Path.GetDirectoryName(OpenDialog.FileName)
                            ' Each picked file is recorded on its own. An error on one file is
                            ' reported, and the loop goes on with the rest.
                            rap.ProfileUsed(Fichier)
                        Catch ex As Exception
                            Utility.MyError(ex, True)
                        End Try
                    Next
                End If
            End With
            OpenDialog.Dispose()

            ' The list is reloaded and rebuilt even when the dialog was cancelled.
            Me.ListView1.Items.Clear()
            Me.FileNameList = rap.ProfileFiles
            RefreshListView()
        End If
    End Sub
    ''' <summary>
    ''' Removes the selected entries from the preferred store. Entries tagged PROTECTED come from
    ''' the default folders, not from the store. If the first selected item is protected, a message
    ''' is shown and nothing is removed.
    ''' </summary>
    Private Sub Btn2_Click(sender As Object, e As EventArgs) Handles Btn2.Click
        If MyNameFile() = NameFile.Prefer And ListView1.SelectedItems.Count > 0 And FileNameList.Count > 0 Then
            Dim FichierListe As ListViewItem = Me.ListView1.SelectedItems.Item(0)
            Dim SelectIndex As Integer = Me.ListView1.SelectedItems.Item(0).Index
            Dim File As String = FichierListe.SubItems(1).Text

            If FichierListe.SubItems.Count > 2 Then
                If FichierListe.SubItems(2).Text = "PROTECTED" Then
                    MsgBox(My.Resources.DeleteProfiles, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                    Exit Sub
                End If
            End If
            ' A new clRecentProfiles is made for each item, and FileNameList is refreshed from it
            ' after each delete.
            For Each oFichierListe As ListViewItem In ListView1.SelectedItems
                Me.ListView1.Items.Remove(oFichierListe)
                Dim NomFichier As String = "PreferReportProfiles.dat"
                Dim rap = New clRecentProfiles(MyAPI, NomFichier)
                File = oFichierListe.SubItems(1).Text
                rap.ProfileDelete(File)
                Me.FileNameList = rap.ProfileFiles
            Next
            RefreshListView()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        FileName = ""
        Me.Close()

    End Sub
    ''' <summary>
    ''' Rebuilds the view from scratch. FileNameList entries get an empty third column. In preferred
    ''' mode, every .pfl file at the top level of each default folder is appended with PROTECTED in
    ''' that column, which Btn2_Click checks.
    ''' </summary>
    Private Sub RefreshListView()
        Dim OneFile As String
        Dim NameOfFile As String
        ListView1.Items.Clear()
        For Each OneFile In FileNameList
            NameOfFile = Path.GetFileName(OneFile)
            With Me.ListView1.Items.Add(NameOfFile)
                .SubItems.Add(OneFile)
                .SubItems.Add("")
            End With
        Next
        If Me.FileNameDat <> "RecentReportProfiles.dat" Then
            For Each StandardPath As String In Me.DefaultFolderForReports
                For Each foundFile As String In My.Computer.FileSystem.GetFiles(StandardPath, FileIO.SearchOption.SearchTopLevelOnly, "*.pfl")
                    With Me.ListView1.Items.Add(Path.GetFileName(foundFile))
                        .SubItems.Add(foundFile)
                        .SubItems.Add("PROTECTED")
                    End With
                Next
            Next
        End If

        ' The old header prefix is removed first; forgetting the last header then makes
        ' ColumnClick sort ascending on SortColumn.
        If m_SortingColumn IsNot Nothing Then m_SortingColumn.Text = m_SortingColumn.Text.Substring(2)
        m_SortingColumn = Nothing
        ColumnClick(Me.ListView1, SortColumn)
    End Sub
    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        ' A double-click acts as the select button only when exactly one item is selected, which
        ' is the same rule that enables btnSelect.
        If ListView1.SelectedItems.Count = 1 Then btnSelect_Click(Nothing, Nothing)
    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        If ListView1.SelectedItems.Count = 1 Then
            btnSelect.Enabled = True
        Else
            btnSelect.Enabled = False
        End If
    End Sub
    Private Sub lvwBooks_ColumnClick(ByVal sender As Object,
    ByVal e As ColumnClickEventArgs) Handles ListView1.ColumnClick
        ' The column is kept so that later rebuilds sort on it.
        SortColumn = e.Column
        ColumnClick(Me.ListView1, SortColumn)
    End Sub
    ' The ColumnHeader for the last column we sorted.
    Private m_SortingColumn As ColumnHeader

    ''' <summary>
    ''' Headers carry the sort order as a two-character prefix: &gt;&gt; for ascending and &lt;&lt;
    ''' for descending. Clicking the same column flips the order, so Name becomes &gt;&gt;Name on
    ''' the first click, &lt;&lt;Name on the second and &gt;&gt;Name on the third. Clicking another
    ''' column resets to ascending and strips the prefix from the old header.
    ''' </summary>
    Private Sub ColumnClick(ByRef Lv As ListView, ByVal column As Integer)
        ' Get the new sorting column.
        Dim new_sorting_column As ColumnHeader = Lv.Columns(column)

        ' Figure out the new sorting order.
        Dim sort_order As System.Windows.Forms.SortOrder
        If m_SortingColumn Is Nothing Then
            ' New column. Sort ascending.
            sort_order = Windows.Forms.SortOrder.Ascending
        Else
            ' See if this is the same column.
            If new_sorting_column.Equals(m_SortingColumn) Then
                ' Same column. Switch the sort order.
                If m_SortingColumn.Text.StartsWith(">>") Then
                    sort_order = Windows.Forms.SortOrder.Descending
                Else
                    sort_order = Windows.Forms.SortOrder.Ascending
                End If
            Else
                ' New column. Sort ascending.
                sort_order = Windows.Forms.SortOrder.Ascending
            End If

            ' Remove the old sort indicator.
            m_SortingColumn.Text =
                m_SortingColumn.Text.Substring(2)
        End If


        ' Display the new sort order.
        m_SortingColumn = new_sorting_column
        ' The old prefix has already been stripped here, so these StartsWith checks look at the
        ' bare header text.
        If sort_order = Windows.Forms.SortOrder.Ascending And
        Not m_SortingColumn.Text.StartsWith(">") Then
            m_SortingColumn.Text = ">>" & m_SortingColumn.Text
        ElseIf sort_order = Windows.Forms.SortOrder.Descending And
            Not m_SortingColumn.Text.StartsWith("<") Then
            m_SortingColumn.Text = "<<" & m_SortingColumn.Text
        End If

        ' Create a comparer.
        Lv.ListViewItemSorter = New ListViewComparer(column, sort_order)

        ' Sort.
        Lv.Sort()
        '  Alternate row background color
        Dim blnAlternate As Boolean = False

        ' Colours are set after sorting because they depend on each row's final position: even
        ' rows use the window colour and odd rows use AliceBlue.
        For lngCt As Integer = 0 To Lv.Items.Count - 1
            If blnAlternate Then
                Lv.Items(lngCt).BackColor = Color.AliceBlue
            Else
                Lv.Items(lngCt).BackColor = SystemColors.Window
            End If

            blnAlternate = Not blnAlternate
        Next
        ' After every sort the first row is selected and the list takes focus.
        If Lv.Items.Count > 0 Then Lv.Items(0).Selected = True
        ' Select the focused item.
        Lv.Select()
        Lv.Focus()
    End Sub
    ''' <summary>
    ''' Sets each column to a percentage of the ListView's width: at 600 pixels, 33 and 67 give 198
    ''' and 402. LgCol is indexed for every column, so it needs an entry for each one.
    ''' </summary>
    Private Sub AdjustColumn(ByVal lw As ListView, ByVal LgCol() As Integer)
        Dim nSize As Point = lw.Size
        Dim numCols As Integer = lw.Columns.Count - 1
        For i As Integer = 0 To numCols
            lw.Columns(i).Width = LgCol(i) / 100 * nSize.X
        Next
    End Sub
    ''' <summary>
    ''' Columns are resized only when a resize drag ends, not on every change of size.
    ''' </summary>
    Private Sub frmProperties_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        AdjustResize()
    End Sub
    Private Sub AdjustResize()
        AdjustColumn(Me.ListView1, New Integer() {33, 67})
    End Sub


End Class
End Namespace
