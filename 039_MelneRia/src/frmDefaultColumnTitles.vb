' Shows a dialog listing user-interface languages with checkboxes and hands the checked language
' codes back to the caller. On load it fills a two-column details list from LocaliseUserSettings
' and shows unavailable languages in gray. The check and selection handlers then undo any check or
' selection on a gray row. OK appends the uppercased codes of the checked rows to the public
' Languages list and closes with DialogResult.OK. Cancel closes without touching that list.
Imports System.Windows.Forms

Public Class frmDefaultColumnTitles
    Public Languages As New List(Of String)

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Build list of selected Languages
        For Each item As ListViewItem In ListView1.CheckedItems
            ' Codes are stored uppercased. Languages is never cleared here, so a second OK on the
            ' same instance adds to the earlier entries.
            Languages.Add(item.Text.ToUpper)
        Next
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmDefaultColumnTitles_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim langueDispo() As LocaliseUserSettings.AvailaibleLanguages
        langueDispo = LocaliseUserSettings.GetUserInterfaceLanguagesList()
        ListView1.View = View.Details
        ListView1.GridLines = True
        ListView1.FullRowSelect = True
        ListView1.HideSelection = False
        ListView1.MultiSelect = False
        ListView1.Columns.Add("Code", 50)
        ' The second column takes the list's width minus 72 px, so a 300 px list gives a 228 px
        ' Language column.
        ListView1.Columns.Add("Language", ListView1.Width - 72)
        ListView1.HeaderStyle = ColumnHeaderStyle.Clickable

        ListView1.Items.Clear()
        For i As Integer = 0 To langueDispo.Length - 1
            Dim item As New ListViewItem()
            item.Text = langueDispo(i).LanguageID
            item.SubItems.Add(langueDispo(i).LanguageName)
            If langueDispo(i).IsAvailaible = False Then

                ' Gray is the only marker of an unavailable language, because both handlers below
                ' compare against Color.Gray's ARGB value. Changing this color without changing
                ' them would let those rows be checked.
                item.ForeColor = Drawing.Color.Gray
            End If
            ListView1.Items.Add(item)
        Next
    End Sub

    Private Sub ListView1_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles ListView1.ItemChecked
        Dim lvi As ListViewItem = e.Item
        If lvi.ForeColor.ToArgb = Drawing.Color.Gray.ToArgb AndAlso lvi.Checked = True Then
            ' Unchecking raises ItemChecked again, but Checked is then False, so the condition
            ' stops the repeat.
            lvi.Checked = False

        End If
    End Sub
    Private Sub ListView1_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles ListView1.ItemSelectionChanged
        Dim lvi As ListViewItem = e.Item
        If lvi.ForeColor.ToArgb = Drawing.Color.Gray.ToArgb AndAlso e.IsSelected = True Then
            ' Deselecting raises the event again with IsSelected False, which ends the repeat.
            lvi.Selected = False
        End If
    End Sub

End Class
