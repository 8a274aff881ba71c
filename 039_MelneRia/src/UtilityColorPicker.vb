' Joins a drop-down color picker and an "automatic" toggle button into one color choice. Picking a
' color releases the toggle and paints the drop-down's background with that color. Pressing the
' toggle clears the pick and resets the background. That background color is the stored value, and
' the caller's handler is attached to its BackColorChanged event so it hears each change. A shared
' flag stops the two handlers from setting off each other while one of them is running.
Imports Elegant.Ui

Public Class UtilityColorPicker

    Private colorPicker As DropDownColorPicker
    Private dropDown As DropDown
    Private tbAutoColor As ToggleButton
    Private _selectingColor As Boolean
    Private _isBackColor As Boolean

    Public Sub New(ByVal colorPicker As DropDownColorPicker, ByVal eventHandler As EventHandler, ByVal tbAutoColor As ToggleButton, ByVal isBackColor As Boolean)
        colorPicker.DropDownStyle = DropDownControlStyle.DropDownList
        colorPicker.Text = String.Empty

        Me.colorPicker = colorPicker
        ' The first child control is taken as the drop-down whose BackColor holds the picked
        ' color.
        Me.dropDown = colorPicker.Controls(0)
        Me.dropDown.Name = colorPicker.Name
        Me.tbAutoColor = tbAutoColor
        Me._isBackColor = isBackColor

        With Me.dropDown
            .UseVisualThemeForBackground = False
            .UseVisualThemeForForeground = False
            .ForeColor = SystemColors.WindowText
            AddHandler .BackColorChanged, eventHandler
        End With

        AddHandler colorPicker.SelectedColorChanged, AddressOf colorPicker_SelectedColorChanged
        AddHandler tbAutoColor.PressedChanged, AddressOf tbAutoColor_PressedChanged
    End Sub

    Public Property SelectedColor() As Color
        Get
            ' In automatic mode the result is the system default for a background or for text, not
            ' the stored color.
            If Me.tbAutoColor.Pressed Then
                Return If(Me._isBackColor, SystemColors.Window, SystemColors.WindowText)
            End If
            Return Me.dropDown.BackColor
        End Get
        Set(ByVal value As Color)
            Me.colorPicker.SelectedColor = value
        End Set
    End Property

    Private Sub colorPicker_SelectedColorChanged(ByVal sender As Object, ByVal e As ColorPropertyChangedEventArgs)
        If Me._selectingColor Then Return
        Me._selectingColor = True
        Me.tbAutoColor.Pressed = False
        Me.dropDown.BackColor = Me.colorPicker.SelectedColor
        Me.colorPicker.Dock = DockStyle.None
        Me._selectingColor = False
    End Sub

    Private Sub tbAutoColor_PressedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Not Me._selectingColor Then
            Me._selectingColor = True
            ' Forcing Pressed back to True means clicking the toggle never releases it; only
            ' picking a color does.
            Me.tbAutoColor.Pressed = True
            Me.colorPicker.SelectedColor = Nothing
            Me.dropDown.BackColor = SystemColors.Window
            Me.colorPicker.Dock = DockStyle.Fill
            Me._selectingColor = False
        End If
        ' Runs even during a nested call, so the caption always matches the final toggle state.
        Me.colorPicker.Text = If(Me.tbAutoColor.Pressed, My.Resources.FormatCellsDialogRes.FORMATCELLS_COLOR_AUTOMATIC, String.Empty)
    End Sub
End Class
