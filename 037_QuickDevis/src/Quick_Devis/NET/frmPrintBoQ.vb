Namespace Quick_Devis.NET
''' <summary>
''' Prints the bill of quantities (tabs "A" and "B") as it is shown, without its prices or without
''' its quantities; the choice is passed to clBoq.Print / PrintPreview as 1, 2 or 3.
''' </summary>
Public Class frmPrintBoQ
    Inherits System.Windows.Forms.Form

    ''' <summary>Set once in the constructor; its bill of quantities is printed.</summary>
    Private m_frmEstimate As frmEstimate

    Private WithEvents rbComplete As New RadioButton
    Private WithEvents rbWithoutPrices As New RadioButton
    Private WithEvents rbWithoutQuantities As New RadioButton
    Private WithEvents btnPrint As New Button
    Private WithEvents btnPrintPreview As New Button
    Private WithEvents btnCancel As New Button

    Public Sub New(ByVal _frmEstimate As frmEstimate)
        InitializeComponent()
        m_frmEstimate = _frmEstimate
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        rbComplete.SetBounds(16, 14, 300, 22)
        rbComplete.Checked = True
        rbWithoutPrices.SetBounds(16, 40, 300, 22)
        rbWithoutQuantities.SetBounds(16, 66, 300, 22)
        btnPrint.SetBounds(16, 104, 96, 27)
        btnPrintPreview.SetBounds(118, 104, 96, 27)
        btnCancel.SetBounds(220, 104, 96, 27)
        btnCancel.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange({rbComplete, rbWithoutPrices, rbWithoutQuantities, btnPrint, btnPrintPreview, btnCancel})
        Me.AcceptButton = btnPrint
        Me.CancelButton = btnCancel
        Me.ClientSize = New Size(332, 143)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Name = "frmPrintBoQ"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>1 the bill as shown, 2 without its prices, 3 without its quantities.</summary>
    Private ReadOnly Property PrintIndex As Integer
        Get
            If rbWithoutPrices.Checked Then Return 2
            If rbWithoutQuantities.Checked Then Return 3
            Return 1
        End Get
    End Property

    Private Sub frmPrintBoQ_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = My.Resources.Resources.PrintBoQ_Caption
        rbComplete.Text = My.Resources.Resources.PrintBoQ_Complete
        rbWithoutPrices.Text = My.Resources.Resources.PrintBoQ_WithoutPrices
        rbWithoutQuantities.Text = My.Resources.Resources.PrintBoQ_WithoutQuantities
        btnPrint.Text = My.Resources.Resources.General_Print
        btnPrintPreview.Text = My.Resources.Resources.General_Preview
        btnCancel.Text = My.Resources.Resources.General_Cancel
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        m_frmEstimate.clBoq.Print(PrintIndex)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnPrintPreview_Click(sender As Object, e As EventArgs) Handles btnPrintPreview.Click
        ' The dialog stays open after the preview, so the user can still print.
        m_frmEstimate.clBoq.PrintPreview(PrintIndex)
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
End Namespace
