' Shows the files attached to the current estimate and lets the user add a file, save a stored
' copy to disk, or remove one. RefreshTheList rebuilds the list from the estimate's entries: each
' value is split on "|" into a file name and a checksum, and each key is shown with its
' five-character "FILES" prefix cut off. The add, extract and remove handlers work from the
' selected row and put "FILES" back in front of the shown ID before calling the estimate. Column
' clicks sort the list through ColumnClick, which keeps the marked header in m_SortingColumn
' across calls. The window size is read from the module settings when the form is built and
' written back when it closes.
Imports QDAPI.CommonFunctions
Imports LorsaTro.Common

Namespace Quick_Devis.NET
Public Class frmFileToEstimate
    Private _Estimate As QDAPI.Estimate 'Objet Estimation courant

    Private PreventFromLoading As Boolean = False
    ''' <summary>
    ''' Index of the last clicked column, reused on every refresh; 0 sorts by file name until a
    ''' header is clicked.
    ''' </summary>
    Private SortColumn As Integer = 0
    Private LastIndexExt As Integer
    Private settings As QDAPI.QDVSettingsMain

    Public Sub New(ByVal FrmEstimateImage As frmEstimate)


        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ' Ajoutez une initialisation quelconque après l'appel d'InitializeComponent().
        _FrmEstimate = FrmEstimateImage
        _Estimate = FrmEstimateImage.MatchingEstimate

        settings = _Estimate.MyAPI.QDVModuleSettings

        ' A stored size of -1 keeps the designer size for that dimension.
        Me.Width = If(settings.FileToEstimateWidth <> -1, settings.FileToEstimateWidth, Me.Width)
        Me.Height = If(settings.FileToEstimateHeight <> -1, settings.FileToEstimateHeight, Me.Height)

        ' The saved size is applied first so that the screen constraint sees the final bounds.
        Me.Bounds = CommonUtility.ConstrainToScreen(Me.Bounds)

    End Sub

    Private Sub frmFileToEstimate_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        settings.FileToEstimateWidth = Me.Width
        settings.FileToEstimateHeight = Me.Height
    End Sub

    Private Sub frmFileToEstimate_Load(sender As Object, e As EventArgs) Handles Me.Load 'Chargement de la form
        LstFiles.LabelEdit = False
        Me.RefreshTheList(False)
    End Sub

    Private Sub btnExtract_Click(sender As Object, e As EventArgs) Handles btnExtract.Click

        Dim FileName As String = GetSelectedName()
        Dim OriginalID As String = GetSelectedID()
        ' Column 1 shows the key without its prefix, so the estimate must get the full "FILES" key
        ' back.
        OriginalID = "FILES" & OriginalID
        'Open file.
        Dim FLDialog As New SaveFileDialog With {
            .Title = My.Resources.Resources.SaveAs,
            .Filter = My.Resources.Resources.AllFiles_Filter,
            .FileName = FileName,
            .CheckFileExists = False,
            .CheckPathExists = True,
            .FilterIndex = 0
        }
        If FLDialog.ShowDialog() = DialogResult.OK Then
            Dim GotError As Boolean = False
            ' The Finally block also runs after the Catch, so GotError is what keeps the success
            ' message from following an error.
            Try

                _Estimate.GetFileAddedFromEstimate(OriginalID, FLDialog.FileName, True)
            Catch ex As Exception
                GotError = True
                MsgBox(String.Format(My.Resources.Resources.UnableToGetFile, FileName, vbNewLine) & vbNewLine & vbNewLine & ex.Message & "!", MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
            Finally
                If Not GotError Then
                    MsgBox(String.Format(My.Resources.Resources.CopyExternalFileOk, FileName, FLDialog.FileName, vbNewLine), MsgBoxStyle.Information, My.Resources.Resources.General_Information)
                End If
            End Try


        End If
    End Sub

    Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click

        'Vérifie si une macro est sélectionnée !
        Dim MacroID As String = GetSelectedID()
        ' The button is normally disabled without a selection, but an empty ID is still caught
        ' here before any prompt.
        If MacroID = "" Then
            MsgBox(My.Resources.Resources.MustSelectMacroToDelete, MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If

        'Demande de confirmation
        Dim MacroName As String = GetSelectedName()
        ' DefaultButton2 makes No the default answer, so pressing Enter keeps the file.
        Dim MsgBoxResult As MsgBoxResult = MsgBox(String.Format(My.Resources.Resources.RemoveMacro, MacroName, vbCrLf), MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, My.Resources.Resources.DeleteMacro2, Microsoft.VisualBasic.MsgBoxResult.Yes)
        If MsgBoxResult = Microsoft.VisualBasic.MsgBoxResult.Yes Then
            'Supprime du fichier et de la liste !
            MacroID = "FILES" & MacroID
            Try
                ' The row is removed only after the estimate removal returns; if it throws, the
                ' list stays unchanged.
                _Estimate.RemoveFileAddedFromEstimate(MacroID)
                LstFiles.SelectedItems(0).Remove()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
            End Try
        End If

    End Sub


    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click

        Dim FilePath As String = ""

        Try
            'Proposition d'une boîte de dialogue de sélection de fichier
            Dim FLDialog As New OpenFileDialog()

            FLDialog.Filter = My.Resources.Resources.AllFiles_Filter
            FLDialog.FilterIndex = 1
            FLDialog.CheckPathExists = True
            FLDialog.AddExtension = True
            FLDialog.Title = My.Resources.Resources.MDI_OpenEstimate
            FLDialog.RestoreDirectory = False


            If FLDialog.ShowDialog() = DialogResult.OK Then
                FilePath = FLDialog.FileName
            Else
                Exit Sub
            End If

            'Contrôle si le path n'est pas vide
            If FilePath = "" Then Exit Sub

            Dim CRC As String = QDAPI.CommonFunctions.GetChecksum(FilePath)
            Dim StandardFilePath As String = System.IO.Path.GetFileName(FilePath)
            ' A duplicate needs both the same file name and the same checksum, so a file with the
            ' same name but different contents is still added.
            If GetSameName(StandardFilePath, CRC) Then
                MsgBox(String.Format(My.Resources.Resources.FileAlreadyExists, FilePath), MsgBoxStyle.Information, My.Resources.Resources.General_Information)
                ' GetSameName has already selected the existing row, and the timer moves focus to
                ' it after the message box closes.
                Timer1.Start()
                Exit Sub
            End If

            Dim Key As String = Me.RandomID()
            ' The stored value is "name|checksum", the form RefreshTheList splits back into
            ' columns 0 and 2.
            _Estimate.SaveFileAddedToEstimate(Key, FilePath, System.IO.Path.GetFileName(FilePath) & "|" & CRC)

            'Ajoute à la liste
            Me.RefreshTheList(False)

            'Sélectionne le nouvel élément créé
            For i As Integer = 0 To LstFiles.Items.Count - 1
                Dim item As ListViewItem = LstFiles.Items(i)
                ' RefreshTheList shows the key without "FILES", so the prefix is put back before
                ' comparing with Key, which already carries it.
                If "FILES" & item.SubItems(1).Text = Key Then
                    item.Selected = True
                    LstFiles.SelectedItems(0).Focused = True
                    Exit For
                End If
            Next i
            LstFiles.Focus()

        Catch ex As Exception

            'Le fichier spécifié est inaccessible
            MsgBox(String.Format(My.Resources.Resources.CannotAccessFile, FilePath) & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical, My.Resources.Resources.General_Error)

        End Try


    End Sub

    Function RandomID() As String

        'Renvoie un ID aléatoire
        Dim x As String = Guid.NewGuid().ToString()
        x = x.Replace("-", "").Trim().ToUpper()
        ' Example: a GUID "a1b2-…" becomes "FILESA1B2…", uppercase hex with no dashes.
        RandomID = "FILES" & x

    End Function

    Function GetSameName(ByRef FileName As String, ByVal CRC As String) As Boolean

        'Cherche si le fichier existe déjà dans la liste
        For i As Integer = 0 To LstFiles.Items.Count - 1
            Dim item As ListViewItem = LstFiles.Items(i)
            ' On a match the row is selected and focused so the user can see which stored file is
            ' the duplicate.
            If item.SubItems(0).Text = FileName AndAlso item.SubItems(2).Text = CRC Then
                item.Selected = True
                LstFiles.SelectedItems(0).Focused = True
                Return True
            End If
        Next i

        LstFiles.Focus()
        Return False

    End Function

    Private Sub RefreshTheList(ByVal KeepItemAsSelected As Boolean)

        If PreventFromLoading Then Exit Sub

        Dim SelectedID As String = ""
        ' The ID is read before Clear, because clearing the items also drops the selection.
        If KeepItemAsSelected Then SelectedID = GetSelectedID()

        'Rafraichit la liste
        LstFiles.Items.Clear()

        Dim dicFiles As Dictionary(Of String, String) = _Estimate.GetAllFilesAddedFromEstimate()
        If dicFiles.Count > 0 Then


            For Each kvp As KeyValuePair(Of String, String) In dicFiles

                ' InStr returns a 1-based position, or 0 when there is no match, and any nonzero
                ' result converts to True, so only keys containing "FILES" are listed.
                If InStr(kvp.Key, "FILES") Then

                    'Sépare le fichier du CRC !
                    Dim FileData As String() = Split(kvp.Value.Trim, "|")

                    Dim lvi As ListViewItem = LstFiles.Items.Add(FileData(0).Trim, 0) 'Charge plusieurs colonnes
                    ' Mid is 1-based, so starting at 6 skips the five prefix characters:
                    ' "FILESAB12" gives "AB12".
                    lvi.SubItems.Add(Mid(kvp.Key.Trim, 6))
                    lvi.SubItems.Add(FileData(1).Trim)

                End If

            Next kvp

            ' This removes the two-character sort marker and forgets the header, so the
            ' ColumnClick calls below start again in ascending order on SortColumn.
            If m_SortingColumn IsNot Nothing Then m_SortingColumn.Text = m_SortingColumn.Text.Substring(2)
            m_SortingColumn = Nothing
            If Not KeepItemAsSelected Then

                If LstFiles.Items.Count > 0 Then
                    ColumnClick(LstFiles, SortColumn)
                    ' After a plain refresh the first row after sorting is selected, which fires
                    ' SelectedIndexChanged and enables the buttons.
                    LstFiles.Items(0).Selected = True
                    LstFiles.SelectedItems(0).Focused = True
                    LstFiles.Focus()
                End If


            Else

                If SelectedID <> "" AndAlso LstFiles.Items.Count > 0 Then
                    ColumnClick(LstFiles, SortColumn)
                    For Each lvi As ListViewItem In LstFiles.Items
                        ' SelectedID has no prefix, just like column 1, so the two values compare
                        ' directly.
                        If lvi.SubItems(1).Text = SelectedID Then
                            lvi.Selected = True
                            LstFiles.SelectedItems(0).Focused = True
                            Exit For
                        End If
                    Next
                End If

            End If

        End If


    End Sub

    Public ReadOnly Property GetSelectedName() As String
        Get
            'Vérifie si un objet est sélectionné dans la liste
            If LstFiles.SelectedItems.Count > 0 Then
                ' Text is the column-0 file name.
                Return LstFiles.SelectedItems(0).Text
            Else
                Return ""
            End If

        End Get
    End Property

    Public ReadOnly Property GetSelectedID() As String
        Get
            'Vérifie si un objet est sélectionné dans la liste
            If LstFiles.SelectedItems.Count > 0 Then
                ' The ID is returned without the "FILES" prefix, so callers add it back before
                ' calling the estimate.
                Return LstFiles.SelectedItems(0).SubItems(1).Text
            Else
                Return ""
            End If
        End Get
    End Property


    Private Sub ListView1_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles LstFiles.ColumnClick
        SortColumn = e.Column
        ColumnClick(LstFiles, SortColumn)
    End Sub


    ''' <summary>
    ''' The header that currently carries a "&gt;&gt;" or "&lt;&lt;" marker, or Nothing when no
    ''' header is marked.
    ''' </summary>
    Dim m_SortingColumn As ColumnHeader

    Private Sub ColumnClick(ByRef Lv As ListView, ByVal column As Integer)

        Dim new_sorting_column As ColumnHeader = Lv.Columns(column)
        Dim sort_order As System.Windows.Forms.SortOrder

        ' With no marked header, sorting always starts ascending.
        If m_SortingColumn Is Nothing Then

            ' Nouveau tri = Ascending
            sort_order = SortOrder.Ascending
        Else

            ' Vérifie si on a bien recliqué sur la même
            ' colonne pour changer l'état de tri
            If new_sorting_column.Equals(m_SortingColumn) Then
                ' Même colonne on change le sens de tri
                If m_SortingColumn.Text.StartsWith(">>") Then
                    ' A ">>" marker means the column is currently ascending, so clicking the same
                    ' column again switches it to descending. Example: "Name" becomes ">>Name",
                    ' then "<<Name", then ">>Name" again.
                    sort_order = SortOrder.Descending
                Else
                    sort_order = SortOrder.Ascending
                End If
            Else
                ' Nouvelle colonne on trie par défaut
                sort_order = SortOrder.Ascending
            End If

            ' Supprime le marquage de tri sauvegarder
            m_SortingColumn.Text =
                m_SortingColumn.Text.Substring(2)
        End If

        ' Sauvegarde la colonne de tri courante
        m_SortingColumn = new_sorting_column

        ' Afiche le changement de sens de tri avec ">>"
        If sort_order = SortOrder.Ascending And
                Not m_SortingColumn.Text.StartsWith(">") Then
            ' Two characters are added here, matching the Substring(2) calls that strip the
            ' marker.
            m_SortingColumn.Text = ">>" & m_SortingColumn.Text
        ElseIf sort_order = SortOrder.Descending And
                Not m_SortingColumn.Text.StartsWith("<") Then
            m_SortingColumn.Text = "<<" & m_SortingColumn.Text
        End If

        '' Affecte la nouvelle colonne de tri
        Lv.ListViewItemSorter =
            New MelneRia.ListViewComparer(column, sort_order)

        '' Trie en utilisant le ListViewItemComparer
        Lv.Sort()

        '' Colore chaque ligne différemment
        Dim back_white As Boolean
        ' back_white starts False, so row 0 gets the window color and every second row after it
        ' gets AliceBlue; this is redone after each sort because rows change position.
        For i As Integer = 0 To Lv.Items.Count - 1
            If back_white Then
                Lv.Items(i).BackColor = Color.AliceBlue
            Else
                Lv.Items(i).BackColor = SystemColors.Window
            End If
            back_white = Not back_white
        Next i

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        'Doit se produire à la seconde suivante si une erreur
        'Sélectionne le dernier élément
        If LstFiles.Items.Count > 0 Then
            ' This assumes a row is still selected whenever the list has items, as GetSameName
            ' left it.
            LstFiles.SelectedItems(0).Focused = True
            LstFiles.Focus()
        End If

        ' Stopping here makes the tick run once for each Start in btnAdd_Click.
        Timer1.Stop()
    End Sub


    Private Sub LstFiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstFiles.SelectedIndexChanged

        If LstFiles.SelectedItems.Count > 0 Then
            ' Remove and Extract are enabled only while a row is selected, so their handlers
            ' normally get a non-empty ID and name.
            btnRemove.Enabled = True
            btnExtract.Enabled = True

        Else
            btnRemove.Enabled = False
            btnExtract.Enabled = False
        End If

    End Sub

End Class
End Namespace
