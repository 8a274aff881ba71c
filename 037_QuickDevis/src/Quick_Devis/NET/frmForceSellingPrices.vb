' A modal dialog that turns a two-way radio choice into a command string. The caller builds it
' with an estimate, shows it, then reads Action once it closes. Captions come from resources on
' Load, and OK maps the checked button to Action with DialogResult OK, while Cancel, Escape or the
' title-bar close leave Action empty.
Namespace Quick_Devis.NET
''' <summary>
''' Asks how the selling prices of the minutes are forced: on every row ("FORCEALLROWS") or the
''' way groups are priced ("FORCEGROUPFASHION"); Action stays "" when the dialog is cancelled.
''' </summary>
Public Class frmForceSellingPrices
    Inherits System.Windows.Forms.Form

    Private ReadOnly estimate As QDAPI.Estimate

    Private WithEvents rbAllRows As New RadioButton
    Private WithEvents rbGroupFashion As New RadioButton
    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button

    ''' <summary>"FORCEALLROWS", "FORCEGROUPFASHION", or "" (cancelled).</summary>
    Public Property Action As String = ""

    Public Sub New(estimate As QDAPI.Estimate)
        Me.estimate = estimate
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        rbAllRows.SetBounds(16, 14, 440, 36)
        rbAllRows.Checked = True
        rbGroupFashion.SetBounds(16, 54, 440, 36)
        btnOK.SetBounds(280, 102, 85, 27)
        btnCancel.SetBounds(371, 102, 85, 27)
        btnCancel.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange({rbAllRows, rbGroupFashion, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.ClientSize = New Size(472, 141)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Name = "frmForceSellingPrices"
        Me.ResumeLayout(False)
    End Sub

    Private Sub frmForceSellingPrices_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = My.Resources.Resources.ForceSellingPrices_Caption
        rbAllRows.Text = My.Resources.Resources.ForceSellingPrices_AllRows
        rbGroupFashion.Text = My.Resources.Resources.ForceSellingPrices_GroupFashion
        btnOK.Text = My.Resources.Resources.General_OK
        btnCancel.Text = My.Resources.Resources.General_Cancel
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Only rbGroupFashion is tested, and rbAllRows starts checked, so OK without any change
        ' gives FORCEALLROWS.
        Action = If(rbGroupFashion.Checked, "FORCEGROUPFASHION", "FORCEALLROWS")
        ' btnOK carries no DialogResult of its own, so it is set here before closing.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Action = ""
        Me.Close()
    End Sub
End Class
End Namespace
