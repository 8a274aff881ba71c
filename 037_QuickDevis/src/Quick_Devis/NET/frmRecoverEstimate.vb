' Lets the user browse estimate files left in the cache folder and in a sibling "lastsaved"
' folder, then restore one to a chosen location, delete it, or delete the whole list. On load, the
' folder paths are derived from the API's cache directory. Each list is then filled by
' GetFileInPath and passed through ColumnClick twice, so it opens sorted descending on the date
' column. The delete, restore and delete-all handlers pick the list and folder from the selected
' tab and build the full path as folder plus the item's Name, so item names must stay equal to
' file names. ListviewRefresh reapplies alternating row colours and focus after each change, and
' the form size is read from and written back to the module settings object.
Namespace Quick_Devis.NET
Public Class frmRecoverEstimate
    ''' <summary>
    ''' Because Compare swaps its arguments, sorting with this comparer gives descending
    ''' case-insensitive order.
    ''' </summary>
    Public Class myReverserClass
        Implements IComparer

        ' Calls CaseInsensitiveComparer.Compare with the parameters reversed.
        Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Compare = New CaseInsensitiveComparer().Compare(y, x)
        End Function
    End Class

    Private myAPI As QDAPI.Common
    ''' <summary>
    ''' Folder prefixes that item names are appended to directly, so each must end with a path
    ''' separator for the joined path to be valid.
    ''' </summary>
    Private Path1 As String
    Private Path2 As String
    Private Path3 As String
    ''' <summary>
    ''' Column index 2 is the date subitem added by GetFileInPath: index 0 is the item text and
    ''' index 1 is the estimate number.
    ''' </summary>
    Private SortColumn1 As Integer = 2
    Private SortColumn3 As Integer = 2
    ''' <summary>
    ''' Working field for ColumnClick. It is loaded from the caller's header on each call, so the
    ''' two lists keep separate sort indicators in m_SortingColumn1 and m_SortingColumn3.
    ''' </summary>
    Private m_SortingColumn As ColumnHeader
    Private m_SortingColumn1 As ColumnHeader
    Private m_SortingColumn3 As ColumnHeader
    Private Settings As QDAPI.QDVSettingsMain
    Public Sub New(_myAPI As QDAPI.Common)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        myAPI = _myAPI

        'Get Modules Settings
        Settings = myAPI.QDVModuleSettings

        'Load Form Dimensions
        Me.Width = If(Settings.RecoverEstimateWidth = -1, Me.Width, Settings.RecoverEstimateWidth)
        ' A stored value of -1 means no size was saved, so the designer size is kept.
        Me.Height = If(Settings.RecoverEstimateHeight = -1, Me.Height, Settings.RecoverEstimateHeight)

        'Check Form Position
        Bounds = LorsaTro.Common.CommonUtility.ConstrainToScreen(Me.Bounds)

        'hide tab2 (No longer needed)
        Me.TabControl1.TabPages.Remove(Me.TabPage2)
    End Sub
    Private Sub frmRecoverEstimate_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The current size is written back to the settings object so the next construction of the
        ' form reuses it.
        Settings.RecoverEstimateWidth = Me.Width
        Settings.RecoverEstimateHeight = Me.Height
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Try
            Dim Lv As ListView = Nothing
            Dim Fi As String
            If TabControl1.SelectedTab Is TabPage1 Then
                Lv = ListView1
                Fi = Path1
            ElseIf TabControl1.SelectedTab Is TabPage2 Then
                Fi = Path2
            ElseIf TabControl1.SelectedTab Is TabPage3 Then
                Lv = ListView3
                Fi = Path3
            Else
                Exit Sub
            End If
            ' An item must be focused; its Name is the file name used as the key in GetFileInPath.
            If Not Lv.FocusedItem Is Nothing Then
                Dim Fichier2Delete As String = Fi & Lv.FocusedItem.Name
                If MsgBox(String.Format(My.Resources.Resources.MDI_Msg_AreYouSureToDelete, Fichier2Delete), vbQuestion + vbYesNo + vbCritical, My.Resources.Resources.General_Confirmation, MsgBoxResult.Yes) = vbYes Then
                    If IO.File.Exists(Fichier2Delete) Then
                        Try
                            IO.File.Delete(Fichier2Delete)
                            ' The list entry is removed only after the file delete succeeds, so a
                            ' failed delete leaves the item visible.
                            Lv.Items.Remove(Lv.FocusedItem)
                            ' Recolours the remaining rows and focuses the item now at the old
                            ' index, or the first item if none is focused.
                            ListviewRefresh(Lv)
                        Catch ex As Exception
                            MyError(ex, True)
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub
    Private Sub btnRestore_Click(sender As Object, e As EventArgs) Handles btnRestore.Click, ListView1.DoubleClick, ListView3.DoubleClick
        Dim sAdd As String = ""
        Dim NoErrorMsg As Boolean = False, CanCopy As Boolean = False
        Try
            Dim Lv As ListView = Nothing
            Dim Fi As String
            If TabControl1.SelectedTab Is TabPage1 Then
                Lv = ListView1
                Fi = Path1
            ElseIf TabControl1.SelectedTab Is TabPage2 Then
                Fi = Path2
            ElseIf TabControl1.SelectedTab Is TabPage3 Then
                Lv = ListView3
                Fi = Path3
            Else
                Exit Sub
            End If
            If Not Lv.FocusedItem Is Nothing Then
                Dim Fichier2Delete As String = Fi & Lv.FocusedItem.Name
                If IO.File.Exists(Fichier2Delete) Then
                    Dim dlg As New Windows.Forms.SaveFileDialog()
                    dlg.Filter = My.Resources.Resources.EstimateSettings_Dlg_Filter1.TrimEnd
                    If Settings.DirEstimates <> "" Then dlg.InitialDirectory = Settings.DirEstimates
                    dlg.CheckPathExists = True
                    ' InStr is 1-based. For "Quote A [123].qdv", "[" is at position 9, so
                    ' Left(name, 7) gives "Quote A" without the space before the bracket. Names
                    ' with no "[" (or one in first place) drop their last four characters, the
                    ' extension.
                    If InStr(Lv.FocusedItem.Name, "[") > 1 Then
                        dlg.FileName = Microsoft.VisualBasic.Left(Lv.FocusedItem.Name, InStr(Lv.FocusedItem.Name, "[") - 2)
                    Else
                        dlg.FileName = Microsoft.VisualBasic.Left(Lv.FocusedItem.Name, Len(Lv.FocusedItem.Name) - 4)
                    End If
                    ' Cancelling the dialog or returning an empty name leaves both files
                    ' untouched.
                    If dlg.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
                    If dlg.FileName = "" Then Exit Sub
                    sAdd = dlg.FileName

                    ' .qdx files are handed to the API's CompressFiles with the chosen target. Any
                    ' other extension is copied as-is.
                    If System.IO.Path.GetExtension(Fichier2Delete).ToLower = ".qdx" Then
                        Try
                            ' An existing target is deleted first because File.Copy without the
                            ' overwrite flag throws when the destination exists.
                            If IO.File.Exists(sAdd) Then
                                IO.File.Delete(sAdd)
                            End If
                            myAPI.CompressFiles(Fichier2Delete, sAdd, "", "", False, False)
                            CanCopy = True
                        Catch ex As Exception
                            MsgBox(String.Format(My.Resources.Resources.CannotDeleteFile, sAdd) & vbCrLf & vbCrLf & ex.Message, vbExclamation, My.Resources.Resources.General_Warning, 0)
                            ' Marks that a message was already shown, so the general handler below
                            ' does not report the same failure again.
                            NoErrorMsg = True
                        End Try
                    Else
                        'Copier le fichier source vers destination
                        Try
                            If IO.File.Exists(sAdd) Then
                                IO.File.Delete(sAdd)
                            End If
                            IO.File.Copy(Fichier2Delete, sAdd)
                            CanCopy = True
                        Catch ex As Exception
                            MsgBox(String.Format(My.Resources.Resources.CannotDeleteFile, sAdd) & vbCrLf & vbCrLf & ex.Message, vbExclamation, My.Resources.Resources.General_Warning, 0)
                            NoErrorMsg = True
                        End Try
                    End If
                    If CanCopy Then MsgBox(My.Resources.Resources.RestituedOK, vbInformation, My.Resources.Resources.General_Confirmation, 0)
                    'Reselect the last selected Item
                    If Lv.Items.Count > 0 Then
                        ' Restores the selection and focus to the item that was focused before the
                        ' dialog opened.
                        Lv.Items.Item(Lv.FocusedItem.Index).Selected = True
                        Lv.Items.Item(Lv.FocusedItem.Index).Focused = True
                        Lv.Focus()
                    End If
                End If
            End If
        Catch ex As QDAPI.QDAPIException
            ' Only error number 30030 from the API gets the "could not be saved" message; other
            ' API errors are silently ignored here.
            If ex.ContainsErrorNumber(30030) Then
                MsgBox(String.Format(My.Resources.Resources.TheEstimateCouldNotBeSaved, sAdd), vbCritical + vbInformation, My.Resources.Resources.General_Warning, 0)
            End If
        Catch ex As Exception
            If Not NoErrorMsg Then MyError(ex, True)
        End Try
    End Sub
    Private Sub btnKill_Click(sender As Object, e As EventArgs) Handles btnKill.Click
        Try
            Dim Lv As ListView = Nothing
            Dim Fi As String
            If TabControl1.SelectedTab Is TabPage1 Then
                Lv = ListView1
                Fi = Path1
            ElseIf TabControl1.SelectedTab Is TabPage2 Then
                Fi = Path2
            ElseIf TabControl1.SelectedTab Is TabPage3 Then
                Lv = ListView3
                Fi = Path3
            Else
                Exit Sub
            End If
            ' A focused item is required even though every item in the list is deleted.
            If Not Lv.FocusedItem Is Nothing Then
                If MsgBox(My.Resources.Resources.MDI_Msg_AreYouSureToDeleteAll, vbQuestion + vbYesNo + vbCritical, My.Resources.Resources.General_Confirmation, MsgBoxResult.Yes) = vbYes Then
                    Try
                        Dim Idx As Integer = 0
                        Dim LastError As Exception = Nothing
                        ' The loop bound uses the count taken at the start. Example with three
                        ' items where the second is locked: I=0 deletes the first item; I=1 fails
                        ' on the locked file and Idx becomes 1; I=2 deletes the last item; only
                        ' the locked one remains.
                        For I As Integer = 0 To Lv.Items.Count - 1
                            Try
                                ' Index Idx: each removal shifts the remaining items up, items that
                                ' cannot be deleted are skipped, and the loop bound is fixed at the starting count.
                                System.IO.File.Delete(Fi & Lv.Items(Idx).Name)
                                Lv.Items.Remove(Lv.Items(Idx))
                            Catch ex As Exception
                                Idx += 1
                                LastError = ex
                            End Try
                        Next
                        ' Only the last failure is reported, once, after the loop finishes.
                        If LastError IsNot Nothing Then MyError(LastError, True)
                    Catch ex As Exception
                        MyError(ex, True)
                    End Try
                    ListviewRefresh(Lv)
                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    Private Sub frmRecoverEstimate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Path1 = myAPI.GetCacheDir
            ' The "Unknown" and "lastsaved" folders are siblings of the cache folder, under its
            ' parent.
            Dim path As String = New IO.DirectoryInfo(Path1).Parent.FullName
            Path2 = IO.Path.Combine(path, "Unknown\")
            Path3 = IO.Path.Combine(path, "lastsaved\")

            LblDiskCache1.Text = String.Format(My.Resources.Resources.Recover_TabText1, Path1)
            LblDiskCache2.Text = String.Format(My.Resources.Resources.Recover_TabText2, Path2)
            LblDiskCache3.Text = String.Format(My.Resources.Resources.Recover_TabText2, Path3)
            ListView1.Items.Clear()
            GetFileInPath(ListView1, Path1)
            ' The first call sorts ascending and prefixes the date header with ">>". The repeated
            ' call sees the same header with ">>" and switches to descending, so the list opens
            ' newest-first if the comparer orders dates.
            m_SortingColumn1 = ColumnClick(ListView1, SortColumn1, m_SortingColumn1)
            m_SortingColumn1 = ColumnClick(ListView1, SortColumn1, m_SortingColumn1)

            ListView3.Items.Clear()
            GetFileInPath(ListView3, Path3)
            m_SortingColumn3 = ColumnClick(ListView3, SortColumn3, m_SortingColumn3)
            m_SortingColumn3 = ColumnClick(ListView3, SortColumn3, m_SortingColumn3)
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one row per .qdv and .qdx file, using the file name as the item key. For .qdv, "Quote A
    ''' [123].qdv" gives the text "Quote A " (trailing space kept) and the estimate number "123". A
    ''' name without "[" gets an empty text, and a missing "]" gives an empty number.
    ''' </summary>
    Public Sub GetFileInPath(_ListView As ListView, _Path As String)
        Dim Fi As String
        Dim Lvi As ListViewItem
        Dim File_Date As String
        Dim Fichier_Type As String

        Dim dirInfo As New IO.DirectoryInfo(_Path)
        Dim QDVInfo As IO.FileInfo() = dirInfo.GetFiles("*.qdv")
        Dim QDXInfo As IO.FileInfo() = dirInfo.GetFiles("*.qdx")
        'Get Item for Files.qdv
        Dim Qdv As Integer = QDVInfo.Count - 1
        For P = 0 To Qdv
            Fi = QDVInfo(P).Name

            'Libellé du devis
            Dim k As Integer = Fi.IndexOf("[")
            ' IndexOf is 0-based and Mid is 1-based, so start k+2 lands just after "[". When k is
            ' -1, the whole name is kept.
            Dim S_Trim As String = Mid(Fi, k + 2, Len(Fi))

            Fichier_Type = If(k > 0, Mid(Fi, 1, k), "")

            ' The overload used is Add(key, text, imageIndex), so the file name becomes the item's
            ' Name. Image 0 marks .qdv files and image 1 marks .qdx files.
            Lvi = _ListView.Items.Add(Fi, Fichier_Type, 0)

            'N° d'estimation
            Dim m As Integer = S_Trim.IndexOf("]")
            S_Trim = If(m > 0, Mid(S_Trim, 1, m), "")
            Lvi.SubItems.Add(S_Trim)

            'Get File Date
            File_Date = CStr(QDVInfo(P).LastWriteTime)

            Lvi.SubItems.Add(File_Date)
        Next

        'Get Item for Files.qdx
        Dim x As Integer = QDXInfo.Count - 1
        For P = 0 To x
            Fi = QDXInfo(P).Name

            'Filter backups from Estimate Verification. Ex: QDVtemp_[EST_VER]_XXXXXXX.qdv
            If Not Fi.StartsWith("QDVtemp_") Then
                ' The .qdx text is the name minus its four-character extension, and the
                ' estimate-number column is left empty.
                Fichier_Type = Mid(Fi, 1, Len(Fi) - 4)
                Lvi = _ListView.Items.Add(Fi, Fichier_Type, 1)

                'Get File Date
                File_Date = CStr(QDXInfo(P).LastWriteTime)

                Lvi.SubItems.Add("")
                Lvi.SubItems.Add(File_Date)
            End If
        Next

    End Sub

    Private Sub ListView1_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles ListView1.ColumnClick
        SortColumn1 = e.Column
        m_SortingColumn1 = ColumnClick(ListView1, SortColumn1, m_SortingColumn1)
    End Sub
    Private Sub ListView3_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles ListView3.ColumnClick
        SortColumn3 = e.Column
        m_SortingColumn3 = ColumnClick(ListView3, SortColumn3, m_SortingColumn3)
    End Sub
    ''' <summary>
    ''' The sort direction is kept only in the header text. A header starting with "&gt;&gt;" is
    ''' re-sorted descending, any other header on the same column is sorted ascending, and a
    ''' different column always starts ascending. The header carrying the new prefix is returned,
    ''' and the caller must store it for the next call.
    ''' </summary>
    Private Function ColumnClick(ByRef Lv As ListView, ByVal column As Integer, SortingColumns As ColumnHeader) As ColumnHeader
        Lv.BeginUpdate()
        m_SortingColumn = SortingColumns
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
        If sort_order = SortOrder.Ascending _
        And
           Not m_SortingColumn.Text.StartsWith(">") _
        Then
            m_SortingColumn.Text = ">>" & m_SortingColumn.Text
        ElseIf sort_order = SortOrder.Descending _
        And
           Not m_SortingColumn.Text.StartsWith("<") _
        Then
            m_SortingColumn.Text = "<<" & m_SortingColumn.Text
        End If

        ' Create a comparer.
        Lv.ListViewItemSorter = New MelneRia.ListViewComparer(column, sort_order)

        ' Sort.
        Lv.Sort()
        Dim [on] As Boolean
        ' Rows with odd index get AliceBlue and even rows the window colour, because the colours
        ' shift after sorting.
        For I As Integer = 0 To Lv.Items.Count - 1
            If [on] Then
                Lv.Items(I).BackColor = Color.AliceBlue
            Else
                Lv.Items(I).BackColor = SystemColors.Window
            End If
            [on] = Not [on]
        Next
        Lv.EndUpdate()
        Return m_SortingColumn
    End Function

    ''' <summary>
    ''' Also runs on Shown, so the first visible tab gets its colours and selection without a tab
    ''' change.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged, MyBase.Shown
        Dim Ilv As ListView = Nothing

        If TabControl1.SelectedTab Is TabPage1 Then
            Ilv = Me.ListView1
        ElseIf TabControl1.SelectedTab Is TabPage2 Then

        ElseIf TabControl1.SelectedTab Is TabPage3 Then
            Ilv = Me.ListView3
        Else
            Exit Sub
        End If
        ListviewRefresh(Ilv)
    End Sub
    Private Sub ListviewRefresh(listview As ListView)
        ' The count check keeps the reselection below from indexing into an empty list.
        If listview.Items.Count > 0 Then
            Dim I As Integer
            Dim [on] As Boolean
            For I = 0 To listview.Items.Count - 1
                If [on] Then
                    listview.Items(I).BackColor = Color.AliceBlue
                Else
                    listview.Items(I).BackColor = SystemColors.Window
                End If
                [on] = Not [on]
            Next
            ' Falls back to the first row when nothing is focused, for example after the focused
            ' item was removed.
            Dim X As Integer = If(listview.FocusedItem Is Nothing, 0, listview.FocusedItem.Index)
            'Reselect the last selected Item
            listview.Items.Item(X).Selected = True
            listview.Items.Item(X).Focused = True
            listview.Focus()
        End If
    End Sub

End Class
End Namespace
