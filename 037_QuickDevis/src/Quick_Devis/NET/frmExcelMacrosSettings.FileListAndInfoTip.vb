' Lists the files added to the estimate in a floating list box laid over a text box, and writes a
' double-clicked name into TextClicked with an "<INTERNAL>" prefix. FileList fills the box and
' PaintListbox places and shows it. Hovering btnInfo shows lblText until the mouse leaves.
Namespace Quick_Devis.NET
Partial Public Class frmExcelMacrosSettings
    Inherits System.Windows.Forms.Form


    Private Sub FileList()

        ListFile.Items.Clear()
        Dim FileList As Dictionary(Of String, String)
        Dim PadLf As Padding
        PadLf.All = 0
        ListFile.ItemPadding = PadLf
        FileList = _Estimate.GetAllFilesAddedFromEstimate()
        If FileList.Count > 0 Then
            For Each pair As KeyValuePair(Of String, String) In FileList
                ' InStr returns a position, so a key containing FILES anywhere counts and all
                ' other entries are skipped.
                If InStr(pair.Key, "FILES") Then
                    ' Only the text before the first "|" is listed, so "a.xlsm|x" shows as
                    ' "a.xlsm".
                    Dim StrSplit() As String = Split(pair.Value.Trim, "|")
                    ListFile.Items.Add(StrSplit(0))
                End If
            Next
        End If
    End Sub

    Private Sub PaintListbox(ByRef TextBox As TextBox)

        Dim CtlPos As Point = XYPos(TextBox)
        Dim LstPos As New Point
        ' Subtracting the form's Location turns the summed parent offsets into a position relative
        ' to the form.
        LstPos.X = CtlPos.X - Location.X
        LstPos.Y = CtlPos.Y - Location.Y
        ListFile.Location = LstPos
        ListFile.Width = TextBox.Width - 25
        ListFile.Visible = True

    End Sub

    Private Sub ListFile_DoubleClick(sender As Object, e As EventArgs) Handles ListFile.DoubleClick
        TextClicked.Text = "<INTERNAL>" & ListFile.SelectedItem
        ListFile.Visible = False
    End Sub

    Private Function XYPos(ctl As Control) As Point
        If ctl.Parent Is Nothing Then
            Return ctl.Location
        Else
            ' Adds each parent's Location until a control with no parent ends the recursion.
            Return ctl.Location + XYPos(ctl.Parent)
        End If
    End Function

    Private Sub btnInfo_MouseHover(sender As Object, e As EventArgs) Handles btnInfo.MouseHover
        Dim LblPos As New Point
        ' Puts the label's right edge 3 pixels left of the button and its top 25 pixels below the
        ' button's top.
        LblPos.X = btnInfo.Location.X - lblText.Width - 3
        LblPos.Y = btnInfo.Location.Y + 25
        lblText.Location = LblPos
        lblText.Visible = True
    End Sub

    Private Sub btnInfo_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo.MouseLeave
        lblText.Visible = False
    End Sub
End Class
End Namespace
