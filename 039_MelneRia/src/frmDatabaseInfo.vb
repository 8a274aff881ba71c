''' <summary>
''' Shows one text in a form: setting DatabaseInfo stores the string and copies it into lblInfo, and
''' the OK button closes the form.
''' </summary>
Public Class frmDatabaseInfo

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Me.Close()
    End Sub

    Friend Property DatabaseInfo As String
        Get
            Return _databaseInfo
        End Get
        Set(value As String)
            _databaseInfo = value
            lblInfo.Text = _databaseInfo
        End Set
    End Property

    Dim _databaseInfo As String

End Class
