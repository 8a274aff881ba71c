' Dialog where the user picks source entries for quantity and selling price, for WBS and
' optionally for minutes, from up to four list boxes. The caller reads the public fields after the
' form closes. _validated becomes "OK" only when OK is pressed with every visible list having a
' selection. Otherwise all fields keep their empty defaults.
Namespace Quick_Devis.NET
Public Class frmSelectSourceForVPandScribe
    Public _validated As String = ""
    Public _selectedItemQtyWBS As String = ""
    Public _selectedItemSellingPriceWBS As String = ""
    Public _selectedItemQtyMinutes As String = ""
    Public _selectedItemSellingPriceMinutes As String = ""

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Hidden selling-price lists and a hidden minutes panel need no selection. Any missing
        ' required selection keeps the dialog open without feedback.
        If ListBoxQtyWBS.SelectedItem Is Nothing _
            OrElse (ListBoxSellingPriceWBS.Visible AndAlso ListBoxSellingPriceWBS.SelectedItem Is Nothing) _
            OrElse (PanelMinutes.Visible AndAlso (ListBoxQtyMinutes.SelectedItem Is Nothing _
                OrElse (ListBoxSellingPricesMinutes.Visible AndAlso ListBoxSellingPricesMinutes.SelectedItem Is Nothing))) Then
            Exit Sub
        End If
        _validated = "OK"
        _selectedItemQtyWBS = ListBoxQtyWBS.SelectedItem.ToString
        ' A list that is hidden leaves its field empty, so an empty field means "not offered", not
        ' "not chosen".
        If ListBoxSellingPriceWBS.Visible Then
            _selectedItemSellingPriceWBS = ListBoxSellingPriceWBS.SelectedItem.ToString
        End If

        'For minutes
        If PanelMinutes.Visible Then
            _selectedItemQtyMinutes = ListBoxQtyMinutes.SelectedItem.ToString
            If ListBoxSellingPricesMinutes.Visible Then
                _selectedItemSellingPriceMinutes = ListBoxSellingPricesMinutes.SelectedItem.ToString
            End If
        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Closing here leaves _validated empty, which tells the caller the dialog was cancelled.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
End Namespace
