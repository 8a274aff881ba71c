' This part of the EditorMini form exports the selected mini macro to a file and imports a file as
' a new mini macro. The list view is the shared state: each row's sub-item 1 holds the macro ID.
' GetSelectedID reads that ID for export, and the import step searches for it to reselect the new
' row. RefreshMacroList rebuilds the list from MacroOwner.GetAllMacros and keeps only IDs that
' carry the "#MINI#" prefix, which the import step adds.
Imports QDAPI

Partial Public Class EditorMini
    Inherits System.Windows.Forms.Form

#Region "Export"
    ''' <summary>
    ''' Both the menu item and the button run this handler. Nothing is exported unless a row is
    ''' selected. The ID and the chosen path go to MacroOwner.GetMacro, and any exception is shown
    ''' as a message rather than propagated.
    ''' </summary>
    Private Sub BtnExport_Click(sender As Object, e As EventArgs) Handles SaveInFileToolStripMenuItem.Click, BtnExport.Click

        '------------------------------------------------
        Dim sMacroId As String = GetSelectedID
        '------------------------------------------------
        If sMacroId = "" Then
            QDAPI.Common.MsgBox(My.Resources.Resources.SelectRequestFirst, MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Dim fdlg As New SaveFileDialog()
        fdlg.Filter = My.Resources.Resources.QDVMiniFiles
        fdlg.FilterIndex = 1
        fdlg.CheckPathExists = True
        fdlg.CheckFileExists = False
        fdlg.AddExtension = True
        fdlg.Title = My.Resources.Resources.SaveQDVMini
        fdlg.RestoreDirectory = False

        Dim sFileToImport As String = ""

        If fdlg.ShowDialog() = DialogResult.OK Then
            sFileToImport = fdlg.FileName
            If sFileToImport = "" Then Exit Sub

            '------------------------------------------------
            Try
                MacroOwner.GetMacro(sMacroId, sFileToImport, True)
            Catch ex As Exception

                QDAPI.Common.MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try

            LstFiles.Focus()
            '------------------------------------------------
        End If
    End Sub
#End Region

#Region "Import a file and adds it to importdb"
    ''' <summary>
    ''' The import writes the file under a newly generated ID, rebuilds the list, and then selects
    ''' the row that was just created.
    ''' </summary>
    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles cmImportRequest.Click, btnImport.Click

        Dim fdlg As New OpenFileDialog()
        fdlg.Filter = My.Resources.Resources.QDVMiniFiles
        fdlg.FilterIndex = 1
        fdlg.CheckPathExists = True
        fdlg.AddExtension = True
        fdlg.Title = My.Resources.Resources.OpenQDVMini
        fdlg.RestoreDirectory = False

        Dim sFileToImport As String = ""

        If fdlg.ShowDialog() = DialogResult.OK Then
            sFileToImport = fdlg.FileName
            If sFileToImport = "" Then Exit Sub

            '------------------------------------------------
            Dim sMacroID As String = MacroProject.CreateRandomMacroID()
            ' The "#MINI#" prefix is what RefreshMacroList filters on, so without it the import
            ' would not appear in the list. The display name is the file name without its
            ' extension, so "C:\data\Totals.txt" becomes "Totals".
            MacroOwner.SaveMacro("#MINI#" + sMacroID, sFileToImport, System.IO.Path.GetFileNameWithoutExtension(sFileToImport))
            RefreshMacroList()
            '-----------------------------------------------
            'trouver l'item crée et lui donner le focus

            For Each it As ListViewItem In LstFiles.Items
                ' This match relies on RefreshMacroList storing the full ID as sub-item 1.
                If it.SubItems(1).Text = "#MINI#" + sMacroID Then
                    it.Selected = True
                    LstFiles.SelectedItems(0).Focused = True
                    Exit For
                End If
            Next

            '-----------------------------------------------
            LstFiles.Focus()
            '-----------------------------------------------
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Returns sub-item 1 of the first selected row, or "" when nothing is selected. Callers treat
    ''' "" as having no selection.
    ''' </summary>
    Public ReadOnly Property GetSelectedID() As String
        Get  'extrait l'identifiant de l'item sélectionné dans la liste
            'et retourne "" si aucun id n'est sélectionné

            If LstFiles.SelectedItems.Count > 0 Then
                Return LstFiles.SelectedItems(0).SubItems(1).Text
            End If

            Return ""
        End Get
    End Property

    Private Sub RefreshMacroList()
        Dim dct As Dictionary(Of String, String) = MacroOwner.GetAllMacros

        LstFiles.Items.Clear()

        If dct.Count > 0 Then

            For Each kvp As KeyValuePair(Of String, String) In dct
                Dim id As String = kvp.Key
                ' Left returns the whole string when the ID is shorter than 6 characters, so short
                ' IDs fail the test without raising an error.
                If Microsoft.VisualBasic.Left(id, 6) = "#MINI#" Then
                    Dim allinone As String = kvp.Value
                    ' Both sides are lowercased, so an entry named "reserved name for events" in
                    ' any casing is left out of the list.
                    If allinone.ToLower = "Reserved Name for Events".ToLower Then Continue For

                    Dim macroItem As New EditorListViewItem()
                    macroItem.ImageIndex = 0
                    macroItem.Text = allinone
                    macroItem.Name = allinone
                    macroItem.Tag = id
                    LstFiles.Items.Add(macroItem)
                    ' The ID is added after the row's text, so it lands at SubItems(1).
                    ' GetSelectedID and the import lookup both depend on that position.
                    macroItem.SubItems.Add(id)
                End If
            Next
        End If

        ' Selecting and focusing the first row gives export a target right away. An empty list
        ' leaves nothing selected.
        If LstFiles.Items.Count > 0 Then
            LstFiles.Items(0).Selected = True
            LstFiles.SelectedItems(0).Focused = True
        End If
        LstFiles.Focus()
    End Sub

    Private Sub EditorMini_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        MelneRia.clHelp.GetHelp(Me, "Requests", "")
        hlpevent.Handled = True
    End Sub

    ''' <summary>
    ''' A Kind of 0 or 1 gives the estimate text and 3 gives the articles database text. Any other
    ''' value, 2 included, falls back to the generic owner text.
    ''' </summary>
    Private Function GetEntireMacroOwnerText() As String
        Select Case MacroOwner.Kind
            Case 0, 1
                Return My.Resources.Resources.EntireEstimate
            Case 3
                Return My.Resources.Resources.EntireArticlesDb
            Case Else
                Return My.Resources.Resources.EntireMacroOwner
        End Select
    End Function

    Private Sub pnlBottom_Paint(sender As Object, e As PaintEventArgs) Handles pnlBottom.Paint

    End Sub

    ''' <summary>
    ''' ToString returns the localized name, so a list control that displays this item shows that
    ''' name while the canonical name stays available.
    ''' </summary>
    Private Class EventListItem
        Public Property LocalizedName As String
        Public Property CanonicalName As String
        Public Property MacroData As EventMacro = Nothing

        Public Sub New(prettyName As String, canonicalName As String)
            Me.LocalizedName = prettyName
            Me.CanonicalName = canonicalName
        End Sub

        Public Overrides Function ToString() As String
            Return Me.LocalizedName
        End Function
    End Class

    ''' <summary>
    ''' OK is fixed at 1, so CANCEL_CLICKED and NAME_CONFLICT take the values 2 and 3.
    ''' </summary>
    Private Enum NewMacroResultEnum
        OK = 1
        CANCEL_CLICKED
        NAME_CONFLICT
    End Enum
End Class
