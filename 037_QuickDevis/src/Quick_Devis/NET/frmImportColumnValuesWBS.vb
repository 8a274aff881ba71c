' Modal picker that shows the importable field names in a list and hands back the one chosen when
' Import is clicked.
Namespace Quick_Devis.NET
Public Class frmImportColumnValuesWBS
    Private _importableFields As List(Of String)
    Public importSelected As String = ""

    Public Sub New(importableFields As List(Of String))
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _importableFields = importableFields

        ListBox1.Items.Clear()
        For Each itm As String In _importableFields
            ListBox1.Items.Add(itm)
        Next
        ' Preselects the first entry, so the list passed in must hold at least one field.
        ListBox1.SelectedIndex = 0
    End Sub

    Private Sub ButtonImport_Click(sender As Object, e As EventArgs) Handles ButtonImport.Click
        ' Relies on the selection made in the constructor; Cancel leaves importSelected at its
        ' initial value.
        importSelected = ListBox1.SelectedItem.ToString
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub
End Class
End Namespace
