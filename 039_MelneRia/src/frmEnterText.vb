''' <summary>
''' A prompt dialog whose constructor fills the caption, prompt label and text box, with the default
''' response preselected in the box. OK and Cancel both copy the typed text into Result before
''' closing, so callers must check DialogResult to tell acceptance from cancellation. On load, the
''' text box gets focus.
''' </summary>
Public Class frmEnterText

    Public Result As String = ""

    Public Sub New(ByVal Prompt As String, Optional ByVal Title As String = "", Optional ByVal DefaultResponse As String = "")
        InitializeComponent()

        Me.Text = Title
        Me.Label1.Text = Prompt
        Me.TextBox1.Text = DefaultResponse

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Result = Me.TextBox1.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Result = Me.TextBox1.Text
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmEnterText_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.TextBox1.Select()
    End Sub

End Class
