Namespace Quick_Devis.NET
''' <summary>
''' A message box shown above every other window (also when the application is not the active
''' one), owned by a hidden top-most window that is disposed afterwards.
''' </summary>
Friend NotInheritable Class clTopMostMessageBox

    Private Sub New()
    End Sub

    Friend Shared Function Show(Text As String, Caption As String, Buttons As MessageBoxButtons, Icon As MessageBoxIcon) As DialogResult
        Using Owner As New Form
            Owner.TopMost = True
            Owner.ShowInTaskbar = False
            Owner.FormBorderStyle = FormBorderStyle.None
            Owner.StartPosition = FormStartPosition.Manual
            Owner.Size = New Size(1, 1)
            Owner.Location = New Point(-32000, -32000)
            Owner.Show()
            Owner.Activate()
            Return MessageBox.Show(Owner, Text, Caption, Buttons, Icon)
        End Using
    End Function

    Friend Shared Function Show(Text As String, Caption As String) As DialogResult
        Return Show(Text, Caption, MessageBoxButtons.OK, MessageBoxIcon.None)
    End Function
End Class
End Namespace
