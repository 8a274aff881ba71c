' A dialog that edits a tree table through an embedded clTreeTableWorkbookView, built from an
' article database, a group database or a bare worksheet. Each constructor creates the view and
' then calls Init, which rebuilds the form's controls, links the radio buttons to IndexFields
' values, localizes the text and loads the table. Checking a radio button pushes its IndexFields
' value into the view. Export, Import and OK hand the work to the view, and OK closes the dialog
' only when saving succeeds. A context-menu item opens a multilanguage editor for a column-1 cell
' and writes the result back to columns 1 and 4.
Option Explicit On
Option Infer Off

Imports QDAPI.QDVDatabase
Imports QDAPI

Public Class frmEditTree

#Region "Const"

#End Region

#Region "Properties"
    Public WithEvents ww As clTreeTableWorkbookView

    Public ReadOnly Property TreeStructureBound As IndexFields
        Get
            Return ww.TreeStructureBound
        End Get
    End Property
    Public Property HideCodeInTree As Boolean
        Get
            Return chkHideCode.Checked
        End Get
        Private Set(value As Boolean)
            chkHideCode.Checked = value
        End Set
    End Property
    Private _languageCode As String
#End Region

#Region "Constructors"
    Public Sub New(ByVal ArtDB As QDAPI.ArticleDatabase, ByVal treeStructureBound As QDAPI.QDVDatabase.IndexFields, langCode As String)
        InitializeComponent() ' Cet appel est requis par le concepteur.
        HideCodeInTree = ArtDB.HideCodeInTree
        ww = New clTreeTableWorkbookView(ArtDB, langCode)
        Init(treeStructureBound, ArtDB.DatabaseInfo.TreeID, langCode)
    End Sub
    Public Sub New(ByVal GroupDB As QDAPI.GroupDatabase, ByVal treeStructureBound As QDAPI.QDVDatabase.IndexFields, langCode As String)
        InitializeComponent() ' Cet appel est requis par le concepteur.
        HideCodeInTree = GroupDB.HideCodeInTree
        ww = New clTreeTableWorkbookView(GroupDB, langCode)
        Init(treeStructureBound, GroupDB.DatabaseInfo.TreeID, langCode)
    End Sub

    ''' <summary>
    ''' In the worksheet variant the hide-code checkbox is hidden, and the article-name option shows
    ''' only when ForDbaseTree is True. A tree ID of -1 is passed to LoadTreeTable.
    ''' </summary>
    Public Sub New(ByVal TreeSheet As SpreadsheetGear.IWorksheet, ByVal treeStructureBound As QDAPI.QDVDatabase.IndexFields, langCode As String, ByVal ForDbaseTree As Boolean)
        InitializeComponent() ' Cet appel est requis par le concepteur.
        chkHideCode.Visible = False
        rbArticleName.Visible = ForDbaseTree
        ww = New clTreeTableWorkbookView(TreeSheet, langCode)
        Init(treeStructureBound, -1, langCode)
    End Sub

    Private Sub Init(ByVal treeStructureBound As QDAPI.QDVDatabase.IndexFields, treeID As Integer, langCode As String)
        _languageCode = langCode
        ' Clearing removes every designer-placed control, so only ww and the tlp layout remain on
        ' the form; any control meant to be visible must sit inside tlp.
        Controls.Clear()
        With ww
            .Dock = DockStyle.Fill
            .Width = Me.ClientSize.Width
            .ContextMenuStrip = ContextMenuStrip1
        End With
        Me.Controls.Add(ww)
        Controls.Add(tlp)
        ' This must be set before InitializeTreeStructureBound, which reads it to pick the button
        ' to check.
        ww.TreeStructureBound = treeStructureBound

        InitializeTreeStructureBound()

        LocalizeForm()

        ww.LoadTreeTable(treeID)
    End Sub
#End Region

#Region "Methods"
    Private Sub InitializeTreeStructureBound()
        Try
            ' Both arrays are indexed by IndexFields value, and slot 1 is Nothing, so value 1 has
            ' no button. For example, a bound of 2 checks rbFamily. A value of 1 or a value
            ' outside 0–5 throws at the Checked line, and the empty Catch then leaves every button
            ' unchecked.
            Dim rbs As RadioButton() = {rbReference, Nothing, rbFamily, rbManufacturer, rbUserField, rbArticleName}
            Dim txt As String() = {My.Resources.Resources.Field_Reference, Nothing, My.Resources.Resources.Field_Family, My.Resources.Resources.Field_Manufacturer, My.Resources.Resources.Field_UserDefinedField, My.Resources.Resources.Field_InternalArticleName}
            For i As Integer = 0 To rbs.Count - 1
                If rbs(i) IsNot Nothing Then
                    rbs(i).Tag = CType(i, IndexFields)
                    rbs(i).Text = txt(i)
                End If
            Next
            ' Checking a button raises CheckedChanged, which writes the same value back to ww.
            rbs(ww.TreeStructureBound).Checked = True
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Events handlers"
    ''' <summary>
    ''' The handler runs both for the button being cleared and for the one being checked. Only the
    ''' checked button copies its Tag, an IndexFields value stored as Object, into the view.
    ''' </summary>
    Private Sub TreeStructureBound_CheckedChanged(sender As Object, e As EventArgs) Handles rbManufacturer.CheckedChanged, rbFamily.CheckedChanged, rbReference.CheckedChanged, rbUserField.CheckedChanged, rbArticleName.CheckedChanged
        Dim rb As RadioButton = sender
        If rb.Checked Then
            ww.TreeStructureBound = rb.Tag
        End If
    End Sub
    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        Try
            ww.Export()
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub
    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        Try
            Using openOirginatorTree As New OpenFileDialog
            With openOirginatorTree
                .Title = My.Resources.OPENFILEDIALOG_OPENTREETABLE_TITLE
                .Filter = My.Resources.XLS_XLSX_Filter
                .CheckFileExists = True
            End With
            ' Import runs only when the user confirms a file, and CheckFileExists ensures that the
            ' file exists.
            If openOirginatorTree.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ww.Import(openOirginatorTree.FileName)
            End If
            End Using
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            ww.SaveAll()
            ' Setting OK closes the modal dialog. On failure the result is reset to None, so the
            ' form stays open, and Finally always restores the cursor.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            Me.DialogResult = Windows.Forms.DialogResult.None
            MyError(ex, True)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub LocalizeForm()
        Text = My.Resources.EDITTREE_FORM_TEXT
        btnOk.Text = My.Resources.BUTTON_OK
        btnCancel.Text = My.Resources.BUTTON_CANCEL
        gbTreeStructureBound.Text = My.Resources.EDITTREE_STRUCTUREBOUND_GROUP
        btnExport.Text = My.Resources.EDITTREE_EXPORT
        btnImport.Text = My.Resources.EDITTREE_IMPORT
    End Sub

    Private Sub MultilanguageEditorToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MultilanguageEditorToolStripMenuItem.Click
        ' Row 0 is treated as the header row, so only data cells in column 1 can be edited here.
        If ww.ActiveCell.Row = 0 OrElse ww.ActiveCell.Column <> 1 Then Exit Sub
        Dim ws As SpreadsheetGear.IWorksheet = ww.ActiveWorksheet
        ' Merges the visible cell text for the current language into the multilanguage string
        ' stored in column 4 of the same row.
        Dim nativeTxt As String = LocaliseUserSettingsAPI.WriteLocalizedStringToMultiLanguage(
            ww.ActiveCell.Text,
            ws.Range(ww.ActiveCell.Row, 4).Text,
            _languageCode, True)
        nativeTxt = EditMultiLanguageString(nativeTxt, String.Format("{0} " & My.Resources.MultiLanguage_For & " [{1}]", My.Resources.Fieldmanager_TitlesShownFieldName, ws.Range(0, 1).Text), _languageCode)
        ' The editor returns this marker on cancel, and nothing is written. Otherwise column 4
        ' receives the full multilanguage string and the cell receives the current-language text
        ' taken from it.
        If nativeTxt <> "\CANCELED\" Then
            ws.Range(ww.ActiveCell.Row, 4).Value = nativeTxt
            ww.ActiveCell.Value = LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(nativeTxt, _languageCode, False)
        End If
    End Sub
#End Region

End Class
