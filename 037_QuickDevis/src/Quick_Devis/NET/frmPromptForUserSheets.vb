' Shows three cell counts passed to the constructor, then closes on a button press and reports the
' choice through DialogResult, which the caller reads after the form closes.
Namespace Quick_Devis.NET
Public Class frmPromptForUserSheets

    ''' <summary>
    ''' The counts are shown as plain integer text, with no check or formatting.
    ''' </summary>
    Sub New(ByVal InvalidCells As Integer, ByVal NrCellsOld As Integer, ByVal NrCellsNew As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.txtInvalidRefs.Text = InvalidCells.ToString()
        Me.txtNewConcernedCells.Text = NrCellsNew.ToString()
        Me.txtOldConcernedCells.Text = NrCellsOld.ToString()
    End Sub

    Private Sub btnCompatible_Click(sender As Object, e As EventArgs) Handles btnCompatible.Click
        ' Callers tell the choices apart only by result: compatible gives Yes, instrument gives
        ' No, cancel gives Cancel.
        Me.DialogResult = DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub btnInstrument_Click(sender As Object, e As EventArgs) Handles btnInstrument.Click
        Me.DialogResult = DialogResult.No
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
