Namespace Quick_Devis.NET
Public Class frmDeleteChildOptions

    Public DeleteChildOption As QDAPI.Estimate.ChildOptions

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        If rbAll.Checked Then
            Me.DeleteChildOption = QDAPI.Estimate.ChildOptions.All
        ElseIf rbBranchOnly.Checked Then
            Me.DeleteChildOption = QDAPI.Estimate.ChildOptions.Branch
        Else
            ' If neither rbAll nor rbBranchOnly is checked, the choice falls through to
            ' SousBranche.
            Me.DeleteChildOption = QDAPI.Estimate.ChildOptions.SousBranche
        End If

        ' The caller reads DeleteChildOption only after seeing OK from ShowDialog.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
End Namespace
