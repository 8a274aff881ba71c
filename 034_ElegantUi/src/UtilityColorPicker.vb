''' <summary>
''' Pairs a color drop-down with an automatic-color toggle, where Color.Empty means automatic.
''' Picking a color updates the toggle, pressing the toggle resets the picker to empty, and the
''' shared _selectingColor flag keeps each handler from being undone by the event the other raises.
''' </summary>
Public Class UtilityColorPicker

    Private colorPicker As DropDownColorPicker
    Private dropDown As DropDown
    Private tbAutoColor As ToggleButton
    Private _selectingColor As Boolean
    Private _isBackColor As Boolean

    ''' <summary>
    ''' Automatic maps to Window or WindowText by isBackColor; otherwise the inner drop-down's back
    ''' color is returned, not the picker's SelectedColor.
    ''' </summary>
    Public Property SelectedColor() As Color
        Get
            If tbAutoColor.Pressed Then
                If _isBackColor Then
                    Return Color.FromKnownColor(KnownColor.Window)
                Else
                    Return Color.FromKnownColor(KnownColor.WindowText)
                End If
            End If
            Return dropDown.BackColor
        End Get
        Set(value As Color)
            colorPicker.SelectedColor = value
        End Set
    End Property

    Public Sub New(colorPicker As DropDownColorPicker, ByVal eventHandler As EventHandler, ByVal tbAutoColor As ToggleButton, isBackColor As Boolean)
        colorPicker.Text = String.Empty
        Me.colorPicker = colorPicker
        ' In the Combo style the inner DropDown sits one level deeper, as the second child of the
        ' first child control.
        If colorPicker.DropDownStyle = DropDownControlStyle.Combo Then
            dropDown = DirectCast(colorPicker.Controls(0).Controls(1), DropDown)
        Else
            dropDown = DirectCast(colorPicker.Controls(0), DropDown)
        End If
        dropDown.Name = colorPicker.Name
        Me.tbAutoColor = tbAutoColor
        _isBackColor = isBackColor

        With dropDown
            .UseVisualThemeForBackground = False
            .UseVisualThemeForForeground = False
            .ForeColor = Color.FromKnownColor(KnownColor.WindowText)
            AddHandler .BackColorChanged, eventHandler
        End With

        AddHandler colorPicker.SelectedColorChanged, AddressOf ColorPicker_SelectedColorChanged
        AddHandler tbAutoColor.PressedChanged, AddressOf TbAutoColor_PressedChanged
    End Sub

    Private Sub ColorPicker_SelectedColorChanged(ByVal sender As Object, ByVal e As ColorPropertyChangedEventArgs)
        If _selectingColor Then
            Return
        End If
        _selectingColor = True

        tbAutoColor.Pressed = (colorPicker.SelectedColor.ToArgb() = Color.Empty.ToArgb())

        _selectingColor = False
    End Sub

    Private Sub TbAutoColor_PressedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If _selectingColor Then
            Return
        End If
        _selectingColor = True

        ' Forced back on, so clicking never releases it; only picking a non-empty color does.
        tbAutoColor.Pressed = True

        ' If the color is already empty it is first set to another value, so the following
        ' assignment of Color.Empty is a real change.
        If colorPicker.SelectedColor.ToArgb() = Color.Empty.ToArgb() Then
            colorPicker.SelectedColor = Color.FromArgb(1)
        End If
        colorPicker.SelectedColor = Color.Empty

        _selectingColor = False
    End Sub
End Class
