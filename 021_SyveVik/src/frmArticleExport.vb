''' <summary>
''' Lets the user pick an export scope: each radio button's Tag holds its EExportType, and the check
''' handler copies it into SelectedExportType for the caller to read after OK.
''' </summary>
Public Class frmArticleExport
    Public SelectedExportType As EExportType   'Valeur par defaut

    Public Sub New(ByVal exportType As EExportType)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        InitializeExportType()
        Dim tabRadioButtons() As RadioButton = {rbEntireDB, rbFilteredDB, rbSelection}
        ' exportType is used directly as the array index, so the array order must follow the
        ' EExportType numeric values.
        tabRadioButtons(exportType).Checked = True  'Seul le bouton radio dont on donne l'index sera coché
    End Sub

    Private Sub InitializeExportType()
        rbEntireDB.Tag = EExportType.EntireDB
        rbFilteredDB.Tag = EExportType.FilteredDB
        rbSelection.Tag = EExportType.Selection
        ' Tags are set first because this check already raises the handler, which covers the
        ' EntireDB case where re-checking raises no event.
        rbEntireDB.Checked = True
    End Sub

    Private Sub ExportType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbEntireDB.CheckedChanged, rbFilteredDB.CheckedChanged, rbSelection.CheckedChanged
        Dim selectedRdb As RadioButton = CType(sender, RadioButton)
        ' Unchecking also raises this event, so only the newly checked button updates the
        ' selection.
        If selectedRdb.Checked Then
            SelectedExportType = CType(selectedRdb.Tag, EExportType)
        End If
    End Sub

    Private Sub btnOk_Click(sender As System.Object, e As System.EventArgs) Handles btnOk.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
End Class
