Namespace Quick_Devis.NET
''' <summary>
''' Picks a value of a list for a cell of an overhead sheet (a currency of the estimate, a kind of
''' amount, a unit of workforce): the list shows the entries, the value of the cell is selected,
''' and NewValue holds the entry chosen with OK (or by a double click).
''' </summary>
Public Class frmCurrencyOfEstimate
    Inherits System.Windows.Forms.Form

    Private WithEvents lstEntries As New ListBox
    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button

    ''' <summary>The entry chosen; the value of the cell while nothing else is chosen.</summary>
    Public Property NewValue As String = ""

    Public Sub New(Entries As IEnumerable(Of String), Cell As SpreadsheetGear.IRange)
        InitializeComponent()
        For Each Entry As String In Entries
            lstEntries.Items.Add(Entry)
        Next
        If Cell IsNot Nothing Then
            NewValue = Cell.Text
            lstEntries.SelectedItem = Cell.Text
        End If
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        lstEntries.SetBounds(8, 8, 224, 180)
        lstEntries.IntegralHeight = False
        btnOK.Text = My.Resources.Resources.General_OK
        btnOK.SetBounds(76, 196, 75, 25)
        btnOK.DialogResult = DialogResult.OK
        btnCancel.Text = My.Resources.Resources.General_Cancel
        btnCancel.SetBounds(157, 196, 75, 25)
        btnCancel.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange({lstEntries, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.ClientSize = New Size(240, 229)
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.StartPosition = FormStartPosition.Manual
        Me.ShowInTaskbar = False
        Me.Name = "frmCurrencyOfEstimate"
        Me.ResumeLayout(False)
    End Sub

    Private Sub lstEntries_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstEntries.SelectedIndexChanged
        If lstEntries.SelectedItem IsNot Nothing Then NewValue = CStr(lstEntries.SelectedItem)
    End Sub

    Private Sub lstEntries_DoubleClick(sender As Object, e As EventArgs) Handles lstEntries.DoubleClick
        If lstEntries.SelectedItem Is Nothing Then Exit Sub
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
End Namespace
