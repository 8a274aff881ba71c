Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' The editor's dialogs are laid out at 96 DPI with AutoScaleMode None and a fixed font: FixFont
''' gives them the system's dialog font at their own size, FixDpiScale scales them to the DPI of the
''' screen.
''' </summary>
Friend Module FormFontAndScaleFixer

    ''' <summary>
    ''' The DPI the dialogs were designed at.
    ''' </summary>
    Private Const DesignDpi As Single = 96.0F

    ''' <summary>
    ''' Replaces the form's font family by the system's dialog font family; size and style stay, so
    ''' the layout is unchanged. Controls that inherit the form's font follow it.
    ''' </summary>
    Public Sub FixFont(form As Form)
        If form Is Nothing Then Return
        Dim systemFamily As FontFamily = SystemFonts.MessageBoxFont.FontFamily
        If form.Font.FontFamily.Name <> systemFamily.Name Then
            form.Font = New Font(systemFamily, form.Font.Size, form.Font.Style)
        End If
    End Sub

    ''' <summary>
    ''' Scales a form that does not scale itself (AutoScaleMode None) by the ratio of the screen's
    ''' DPI to 96. Forms that scale themselves, or a screen at 96 DPI, are left as they are.
    ''' </summary>
    Public Sub FixDpiScale(form As Form)
        If form Is Nothing OrElse form.AutoScaleMode <> AutoScaleMode.None Then Return
        Dim dpi As Single
        Using g As Graphics = form.CreateGraphics()
            dpi = g.DpiX
        End Using
        If dpi > 0 AndAlso Math.Abs(dpi - DesignDpi) > 0.5F Then
            Dim factor As Single = dpi / DesignDpi
            form.Scale(New SizeF(factor, factor))
        End If
    End Sub

End Module
