' Dialog that collects a class, form or module name and closes with OK only when the name passes
' CommonUtility's variable-name check; a failed check leaves the dialog open. When IsRenaming is
' set, a trailing ".FORM.Designer" or ".FORM" is removed before that check.
Imports LorsaTro.Common
Imports QDV_Editor.FormFontAndScaleFixer

Friend Class CreateFile
    Friend Property IsRenaming As Boolean = False

    Sub New()
        InitializeComponent()
        FixFont(Me)
        FixDpiScale(Me)
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If String.IsNullOrWhiteSpace(txtModuleName.Text) Then
            MessageBox.Show("Please enter a Class / Form / Module Name...", "Module name missing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim moduleName As String = txtModuleName.Text
        If IsRenaming Then
            ' The longer suffix is tested first, so "Main.FORM.Designer" becomes "Main"; only the
            ' local copy is trimmed and the textbox text stays as typed.
            If moduleName.EndsWith(".FORM.Designer") Then
                moduleName = moduleName.Substring(0, moduleName.Length - ".FORM.Designer".Length)
            Else
                If moduleName.EndsWith(".FORM") Then
                    moduleName = moduleName.Substring(0, moduleName.Length - ".FORM".Length)
                End If
            End If
        End If

        If CommonUtility.CanNameBeUsedToNameAVariable(moduleName, True) Then
            DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
