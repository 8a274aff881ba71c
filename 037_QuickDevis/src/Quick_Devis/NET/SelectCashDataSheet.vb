' Dialog for picking one name: FillList loads the names and preselects the first, so it needs at
' least one; Button1 puts the selection in ReturnedName, Button2 leaves it empty.
Namespace Quick_Devis.NET
Public Class SelectCashDataSheet

    Public ReturnedName As String = ""

    Sub FillList(ByVal Names() As String)
        ListBox1.Items.Clear()
        For i As Integer = 0 To UBound(Names)
            ListBox1.Items.Add(Names(i))
        Next
        ListBox1.SelectedItem = ListBox1.Items(0)

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ReturnedName = ListBox1.SelectedItem.ToString
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ReturnedName = ""
        Me.Close()
    End Sub
End Class
End Namespace
