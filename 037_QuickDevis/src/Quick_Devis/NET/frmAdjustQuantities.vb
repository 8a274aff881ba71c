Namespace Quick_Devis.NET
''' <summary>
''' Asks the new value of the quantity of the first selected row of the minutes; the caller scales
''' the quantities of the selected rows by NewQuantity / the old quantity.
''' </summary>
Public Class frmAdjustQuantities
    Inherits System.Windows.Forms.Form

    Private ReadOnly OldQuantity As Double
    Private ReadOnly QuantityName As String

    Private lblText As New Label
    Private WithEvents txtQuantity As New TextBox
    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button

    ''' <summary>The value entered (the old quantity until OK is clicked).</summary>
    Public Property NewQuantity As Double

    ''' <param name="OldQuantity">The quantity of the first selected row.</param>
    ''' <param name="QuantityName">The shown name of the quantity column.</param>
    Public Sub New(OldQuantity As Double, QuantityName As String)
        Me.OldQuantity = OldQuantity
        Me.QuantityName = QuantityName
        Me.NewQuantity = OldQuantity
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        lblText.SetBounds(12, 12, 340, 36)
        txtQuantity.SetBounds(12, 52, 340, 22)
        txtQuantity.TextAlign = HorizontalAlignment.Right
        btnOK.SetBounds(176, 86, 85, 27)
        btnCancel.SetBounds(267, 86, 85, 27)
        btnCancel.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange({lblText, txtQuantity, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.ClientSize = New Size(364, 125)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Name = "frmAdjustQuantities"
        Me.ResumeLayout(False)
    End Sub

    Private Sub frmAdjustQuantities_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = My.Resources.Resources.AdjustQuantities
        lblText.Text = String.Format(My.Resources.Resources.AdjustQuantities_Text, QuantityName, OldQuantity)
        txtQuantity.Text = OldQuantity.ToString
        btnOK.Text = My.Resources.Resources.General_OK
        btnCancel.Text = My.Resources.Resources.General_Cancel
        txtQuantity.SelectAll()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim Value As Double
        ' The value is read in the user's culture, as the sheets show it.
        If Not Double.TryParse(txtQuantity.Text.Trim, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.CurrentCulture, Value) Then
            MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_MustBeNumeric, QuantityName), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            txtQuantity.Focus()
            Exit Sub
        End If
        NewQuantity = Value
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
