' Shows the paste-special choices as radio buttons and a checkbox, and turns them into
' SpreadsheetGear paste settings in public fields. The caller reads those fields after the dialog
' closes with OK; Cancel closes it without changing them.
Imports SpreadsheetGear
Public Class frmPasteSpecial

    ''' <summary>
    ''' Has no initializer, so it keeps its previous value, or the enum's zero value, when no radio
    ''' button is checked on OK.
    ''' </summary>
    Public PasteType As PasteType
    Public PasteOperation As PasteOperation = SpreadsheetGear.PasteOperation.None
    Public Transpose As Boolean = False
    Public SkipBlanks As Boolean = False

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The first checked button in this order decides the paste type; with none checked,
        ' PasteType is left as it was.
        If rbAll.Checked Then
            PasteType = SpreadsheetGear.PasteType.All
        ElseIf rbAllExceptBorders.Checked Then
            PasteType = SpreadsheetGear.PasteType.AllExceptBorders
        ElseIf rbColumnWidths.Checked Then
            PasteType = SpreadsheetGear.PasteType.ColumnWidths
        ElseIf rbComments.Checked Then
            PasteType = SpreadsheetGear.PasteType.Comments
        ElseIf rbFormats.Checked Then
            PasteType = SpreadsheetGear.PasteType.Formats
        ElseIf rbFormulas.Checked Then
            PasteType = SpreadsheetGear.PasteType.Formulas
        ElseIf rbFormulasAndNumberFormats.Checked Then
            PasteType = SpreadsheetGear.PasteType.FormulasAndNumberFormats
        ElseIf rbValidation.Checked Then
            PasteType = SpreadsheetGear.PasteType.Validation
        ElseIf rbValues.Checked Then
            PasteType = SpreadsheetGear.PasteType.Values
        ElseIf rbValuesAndNumberFormats.Checked Then
            PasteType = SpreadsheetGear.PasteType.ValuesAndNumberFormats
        End If

        Transpose = chkTranspose.Checked

        ' Setting DialogResult is what makes ShowDialog return OK, telling the caller the fields
        ' now hold the user's choices.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
