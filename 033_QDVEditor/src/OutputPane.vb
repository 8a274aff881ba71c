' Extends the debugger's output pane so its message list can scroll sideways and Ctrl+C copies
' every message. OnLoad stores the list, and the key handler relies on that stored reference.
Imports System.Windows.Forms
Imports Veldevik.Scripter.Debugger.UI

Friend Class OutputPane
    Inherits Output

    Private lbMessages As System.Windows.Forms.ListBox = Nothing

    Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Only direct child controls are searched, and the first ListBox wins. If none is found,
        ' lbMessages stays Nothing and both features are skipped.
        For Each ctrl As Object In Controls
            If TypeOf ctrl Is ListBox Then
                lbMessages = DirectCast(ctrl, ListBox)
                Exit For
            End If
        Next
        If Not lbMessages Is Nothing Then
            lbMessages.HorizontalScrollbar = True
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' All items are copied, not just the selected ones, and only while the list has focus. The
        ' key is still passed to the base handler afterwards.
        If keyData = (Keys.C Or Keys.Control) AndAlso Not lbMessages Is Nothing AndAlso lbMessages Is ActiveControl Then
            Dim b As New System.Text.StringBuilder
            For i As Integer = 0 To lbMessages.Items.Count - 1
                b.AppendLine(lbMessages.Items(i).ToString)
            Next
            ' An empty list builds no text, so the clipboard keeps its previous contents.
            If b.Length > 0 Then
                Clipboard.SetText(b.ToString)
            End If
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
