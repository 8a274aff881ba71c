''' <summary>
''' Shows an article information text: setting ArticleInfo stores the string and puts it in lblInfo
''' at once, and OK, which Enter also triggers through AcceptButton, closes the form.
''' </summary>
Public Class frmArticleInfo
    Public Sub New()
        InitializeComponent()
        Me.AcceptButton = btnOk
    End Sub

    Private mArticleInfo As String

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.Close()
    End Sub

    Friend Property ArticleInfo() As String
        Get
            Return mArticleInfo
        End Get
        Set(ByVal value As String)
            mArticleInfo = value
            lblInfo.Text = mArticleInfo
        End Set
    End Property
End Class
