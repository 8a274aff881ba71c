' Shared Windows Forms helpers: an empty-input warning and pixel-point conversions at 72 points
' per inch.
Imports System.Windows.Forms

Public NotInheritable Class UIUtility
    Public Shared Function CheckInputIsEmpty(ctl As Control, msg As String, msgTitle As String) As Boolean
        ' Whitespace-only text counts as empty; True means the user was warned and the control was
        ' focused.
        If String.IsNullOrEmpty(Trim(ctl.Text)) Then
            MsgBox(msg, MsgBoxStyle.Exclamation, msgTitle)
            ctl.Select()
            Return True
        End If
        Return False
    End Function
    Public Shared Function Pixels2Points(ByVal pixels As Single, ByVal DpiPX As Single) As Single
        ' At 96 DPI, 96 pixels become 72 points.
        Return pixels * 72.0F / DpiPX
    End Function
    Public Shared Function Points2Pixels(ByVal points As Single, ByVal DpiPX As Single) As Single
        Return points * DpiPX / 72.0F
    End Function
End Class
