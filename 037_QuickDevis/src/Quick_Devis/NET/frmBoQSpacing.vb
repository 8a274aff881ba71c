' Dialog that picks a row spacing from 0 to 8; the buttons' DialogResult closes it, and Spacing
' reads the control's value.
Namespace Quick_Devis.NET
''' <summary>
''' The spacing of the rows of the BoQ or of a report: 0 (no spacing) to 8 (the widest).
''' </summary>
Public Class frmBoQSpacing
    Inherits System.Windows.Forms.Form

    Private lblSpacing As New Label
    Private numSpacing As New NumericUpDown
    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button

    ''' <summary>The spacing chosen.</summary>
    Public ReadOnly Property Spacing As Integer
        Get
            Return CInt(numSpacing.Value)
        End Get
    End Property

    Public Sub New(Spacing As Integer)
        InitializeComponent()
        ' Clamped first, so 12 gives 8 and -3 gives 0, keeping the NumericUpDown from rejecting
        ' the value.
        numSpacing.Value = Math.Max(0, Math.Min(8, Spacing))
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        lblSpacing.Text = My.Resources.Resources.Spacing
        lblSpacing.SetBounds(12, 15, 120, 20)
        numSpacing.Minimum = 0
        numSpacing.Maximum = 8
        numSpacing.SetBounds(140, 12, 60, 22)
        btnOK.Text = My.Resources.Resources.General_OK
        btnOK.SetBounds(44, 48, 75, 25)
        btnOK.DialogResult = DialogResult.OK
        btnCancel.Text = My.Resources.Resources.General_Cancel
        btnCancel.SetBounds(125, 48, 75, 25)
        btnCancel.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange({lblSpacing, numSpacing, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.ClientSize = New Size(212, 85)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Me.Text = My.Resources.Resources.Spacing
        Me.Name = "frmBoQSpacing"
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
