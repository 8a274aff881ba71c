''' <summary>
''' Position, size and state of a window, kept in the settings files between sessions.
''' </summary>
<Serializable()>
Public Class WindowSetting
    Public WindowState As FormWindowState = FormWindowState.Normal
    Public WindowSize As Size
    Public WindowLocation As Point
End Class

''' <summary>
''' Applies saved window settings.
''' </summary>
Public NotInheritable Class WindowUtility

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Puts the form back where and as it was, kept on the screen. Nothing, or settings without a
    ''' size, leave the form as it is; a minimized state is restored as normal.
    ''' </summary>
    Public Shared Sub ApplyWindowSettings(setting As WindowSetting, form As Form)
        If setting Is Nothing OrElse form Is Nothing OrElse setting.WindowSize.Width <= 0 OrElse setting.WindowSize.Height <= 0 Then Exit Sub
        form.WindowState = FormWindowState.Normal
        form.StartPosition = FormStartPosition.Manual
        form.Bounds = CommonUtility.ConstrainToScreen(New Rectangle(setting.WindowLocation, setting.WindowSize))
        If setting.WindowState = FormWindowState.Maximized Then form.WindowState = FormWindowState.Maximized
    End Sub
End Class
