''' <summary>
''' Shows Code in an editable text box when loaded, so callers should set Code and DefaultCode
''' before showing the dialog. Reset asks for confirmation and, on Yes, puts DefaultCode into the
''' box. Only Retry copies the edited text back into Code, then closes with DialogResult.Retry.
''' Every handler silently swallows exceptions.
''' </summary>
Friend Class CorrectEventsMacroDlg

    Public Property DefaultCode As String = ""
    Public Property Code As String = ""

    Sub New()
        InitializeComponent()
    End Sub

    Private Sub CorrectEventsMacroDlg_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            TextBox1.Text = Code
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BtnReset_Click(sender As Object, e As EventArgs) Handles BtnReset.Click
        Try
            Dim result As DialogResult = MessageBox.Show(lblReallyResetToFactoryCode.Text, "",
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = Windows.Forms.DialogResult.Yes Then
                TextBox1.Text = DefaultCode
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BtnRetry_Click(sender As Object, e As EventArgs) Handles BtnRetry.Click
        Try
            Code = TextBox1.Text
            Me.DialogResult = Windows.Forms.DialogResult.Retry
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub
End Class
