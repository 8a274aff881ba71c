' Dialog offering two ways to remove the latest version, each a button whose caption carries that
' version's letters. A click stores the choice in Action and closes with OK. Cancel, Escape or
' closing the window leaves Action at "" and returns Cancel.
Namespace Quick_Devis.NET
''' <summary>
''' Asks how the latest version is removed: only removed ("DELETE"), or removed after its contents
''' are restored into the current estimate ("DELETEANDRESTORE"); Action stays "" when cancelled.
''' </summary>
Public Class frmDeleteVersionProgress
    Inherits System.Windows.Forms.Form

    Private WithEvents btnDelete As New Button
    Private WithEvents btnDeleteAndRestore As New Button
    Private WithEvents btnCancel As New Button

    ''' <summary>"DELETE", "DELETEANDRESTORE", or "" (cancelled).</summary>
    Public Property Action As String = ""

    ''' <param name="LatestVersion">The number of the latest version (shown as its letters).</param>
    Public Sub New(LatestVersion As Integer)
        InitializeComponent()
        ' GetColumnAsLetters turns the version number into the letters that both captions show
        ' through their format strings.
        Dim Letters As String = QDAPI.Common.GetColumnAsLetters(LatestVersion)
        btnDelete.Text = String.Format(My.Resources.Resources.DeleteVersion_Delete, Letters)
        btnDeleteAndRestore.Text = String.Format(My.Resources.Resources.DeleteVersion_DeleteAndRestore, Letters)
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        btnDelete.SetBounds(12, 12, 420, 32)
        btnDeleteAndRestore.SetBounds(12, 50, 420, 44)
        btnCancel.SetBounds(347, 104, 85, 27)
        btnCancel.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange({btnDelete, btnDeleteAndRestore, btnCancel})
        Me.CancelButton = btnCancel
        Me.ClientSize = New Size(444, 143)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Name = "frmDeleteVersionProgress"
        Me.ResumeLayout(False)
    End Sub

    Private Sub frmDeleteVersionProgress_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = My.Resources.Resources.DeleteVersion_Caption
        btnCancel.Text = My.Resources.Resources.General_Cancel
    End Sub

    ''' <summary>
    ''' Both action buttons set DialogResult themselves, since only Cancel has it preset.
    ''' </summary>
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Action = "DELETE"
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnDeleteAndRestore_Click(sender As Object, e As EventArgs) Handles btnDeleteAndRestore.Click
        Action = "DELETEANDRESTORE"
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' btnCancel's preset DialogResult already makes the dialog return Cancel; this handler only
    ''' clears Action.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Action = ""
        Me.Close()
    End Sub
End Class
End Namespace
