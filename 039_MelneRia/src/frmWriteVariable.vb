' Lets the user pick a listed entry and points the workbook name it begins with at the given cell.
' On OK, the text before the first space is taken as the name and redefined to refer to the cell's
' address. The name is added only when the constructor's CreateName flag is True, and
' double-clicking an entry acts as OK.
Imports SpreadsheetGear
Public Class frmWriteVariable
    Dim values As List(Of String)
    Dim cell As IRange
    Dim CreateName As Boolean
    Public Sub New(ByVal Cell As IRange, ByVal values As List(Of String), ByVal CreateName As Boolean)

        ' This call is required by the designer.
        InitializeComponent()
        Me.values = values
        Me.cell = Cell
        Me.CreateName = CreateName
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub frmWriteVariable_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.ListBox1.Items.AddRange(values.ToArray)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If Me.ListBox1.SelectedItem IsNot Nothing Then
            Dim Tmp As String = Me.ListBox1.SelectedItem
            ' "Total cost" gives "Total"; with no space, or a space at position 0, the whole text
            ' is used.
            Dim pos As Integer = Tmp.IndexOf(" ")
            If pos > 0 Then
                Tmp = Tmp.Substring(0, pos)
            End If
            Dim name As IName = cell.Worksheet.Workbook.Names.Item(Tmp)
            ' A missing name with CreateName False changes nothing, yet the dialog still returns
            ' OK.
            If name Is Nothing And (CreateName) Then
                cell.Worksheet.Workbook.Names.Add(Tmp, "=" & cell.Address)
            ElseIf name IsNot Nothing Then
                name.RefersTo = "=" & cell.Address
            End If
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
        btnOK_Click(sender, e)
    End Sub
End Class
