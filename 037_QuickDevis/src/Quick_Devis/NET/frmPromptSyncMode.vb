' Dialog that turns the user's radio-button choice into a synchronization mode, stored in the
' public SyncMode field when OK is clicked.
Namespace Quick_Devis.NET
Public Class frmPromptSyncMode

    '----------
    ' Variables
    '----------
    Public SyncMode As QDAPI.Estimate.ESynchroMode

    '---------
    ' Routines
    '---------
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        If rbParent.Checked Then
            SyncMode = QDAPI.Estimate.ESynchroMode.enumSCHM_ParentOnly
        ElseIf rbChild.Checked Then
            SyncMode = QDAPI.Estimate.ESynchroMode.enumSCHM_ChildOnly
        ElseIf rbParentThenChild.Checked Then
            SyncMode = QDAPI.Estimate.ESynchroMode.enumSCHM_ParentThenChild
        Else
            ' With no button checked, the mode falls back to parent only, the same as the first
            ' choice.
            SyncMode = QDAPI.Estimate.ESynchroMode.enumSCHM_ParentOnly
        End If

        ' The form closes only after SyncMode has been set.
        Me.Close()

    End Sub

End Class
End Namespace
