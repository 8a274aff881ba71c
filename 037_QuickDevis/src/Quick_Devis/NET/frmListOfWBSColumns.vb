' A modal picker whose entries the caller adds through the Friend ListBox1 before showing it. OK,
' or a double-click on a selected entry, returns that entry's text in SelectedColumn; Cancel,
' Escape or closing leave it empty.
Namespace Quick_Devis.NET
''' <summary>
''' Lets the user pick one WBS column among the entries the caller put in ListBox1 (the scenarios
''' window: label, padding, mnemonic). SelectedColumn is the entry chosen, "" when cancelled.
''' </summary>
Public Class frmListOfWBSColumns
    Inherits System.Windows.Forms.Form

    Friend WithEvents ListBox1 As New ListBox
    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button

    ''' <summary>The entry chosen ("" until OK is clicked).</summary>
    Public Property SelectedColumn As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        ListBox1.SetBounds(12, 12, 360, 290)
        ListBox1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        ListBox1.HorizontalScrollbar = False
        ListBox1.IntegralHeight = False
        btnOK.SetBounds(196, 312, 85, 27)
        btnOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnCancel.SetBounds(287, 312, 85, 27)
        btnCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnCancel.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange({ListBox1, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.ClientSize = New Size(384, 351)
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Name = "frmListOfWBSColumns"
        Me.ResumeLayout(False)
    End Sub

    Private Sub frmListOfWBSColumns_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = My.Resources.Resources.ListOfWBSColumns
        btnOK.Text = My.Resources.Resources.General_OK
        btnCancel.Text = My.Resources.Resources.General_Cancel
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' The item's ToString is returned, so the caller gets back the text it added; with no
        ' selection this gives "" with DialogResult OK.
        SelectedColumn = If(ListBox1.SelectedItem Is Nothing, "", ListBox1.SelectedItem.ToString)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
        ' A double-click on blank space with nothing selected does nothing.
        If ListBox1.SelectedItem IsNot Nothing Then btnOK_Click(sender, e)
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        SelectedColumn = ""
        Me.Close()
    End Sub
End Class
End Namespace
