Namespace Quick_Devis.NET
''' <summary>
''' Asks what becomes of the fields of the rows being replaced (by an article, a set): all are
''' kept, only the quantities are kept, or everything is replaced; closing the window (the red
''' cross) cancels the replacement.
''' </summary>
Public Class frmKeepFields
    Inherits System.Windows.Forms.Form

    Public Enum result
        RedCross
        KeepAll
        KeepOnlyQuantities
        ReplaceAll
    End Enum

    ''' <summary>The choice of the user (RedCross until a button is clicked).</summary>
    Public Property Answer As result = result.RedCross

    Private lblMessage As New Label
    Private WithEvents btnKeepAll As New Button
    Private WithEvents btnKeepOnlyQuantities As New Button
    Private WithEvents btnReplaceAll As New Button

    ''' <param name="Message">The question, with the fields concerned.</param>
    ''' <param name="KeepOnlyQuantitiesHidden">The choice of keeping only the quantities is not offered.</param>
    Public Sub New(Message As String, KeepOnlyQuantitiesHidden As Boolean)
        InitializeComponent()
        lblMessage.Text = Message
        btnKeepOnlyQuantities.Visible = Not KeepOnlyQuantitiesHidden
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        lblMessage.SetBounds(12, 12, 456, 120)
        btnKeepAll.Text = My.Resources.Resources.KeepAll
        btnKeepAll.SetBounds(12, 140, 146, 27)
        btnKeepOnlyQuantities.Text = My.Resources.Resources.KeepOnlyQuantities
        btnKeepOnlyQuantities.SetBounds(167, 140, 146, 27)
        btnReplaceAll.Text = My.Resources.Resources.ReplaceAll
        btnReplaceAll.SetBounds(322, 140, 146, 27)
        Me.Controls.AddRange({lblMessage, btnKeepAll, btnKeepOnlyQuantities, btnReplaceAll})
        Me.ClientSize = New Size(480, 179)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Me.Text = My.Resources.Resources.General_Question
        Me.Name = "frmKeepFields"
        Me.ResumeLayout(False)
    End Sub

    Private Sub btnKeepAll_Click(sender As Object, e As EventArgs) Handles btnKeepAll.Click
        Answer = result.KeepAll
        Me.Close()
    End Sub

    Private Sub btnKeepOnlyQuantities_Click(sender As Object, e As EventArgs) Handles btnKeepOnlyQuantities.Click
        Answer = result.KeepOnlyQuantities
        Me.Close()
    End Sub

    Private Sub btnReplaceAll_Click(sender As Object, e As EventArgs) Handles btnReplaceAll.Click
        Answer = result.ReplaceAll
        Me.Close()
    End Sub
End Class
End Namespace
