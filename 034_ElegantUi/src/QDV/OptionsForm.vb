' Shows one options page at a time: each toggle button, when pressed, brings its own panel to the
' front to fill the form area. The constructor presses the Popular button so that page is selected
' first.
Namespace QDV
Public Class OptionsForm
    Public Sub New()
        InitializeComponent()

        PopularPageToggleButton.Pressed = True
    End Sub

    Private Sub PopularPageToggleButton_PressedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PopularPageToggleButton.PressedChanged
        If PopularPageToggleButton.Pressed Then
            SetCurrentPage(PopularPagePanel)
        End If
    End Sub

    ''' <summary>
    ''' The panel is docked to fill and raised above its siblings, so it covers the other page
    ''' panels rather than hiding them; their Visible state is left as it was.
    ''' </summary>
    Private Sub SetCurrentPage(ByVal panel As Panel)
        panel.Visible = True
        panel.Dock = DockStyle.Fill
        panel.BringToFront()
    End Sub

    Private Sub DisplayPageToggleButton_PressedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DisplayPageToggleButton.PressedChanged
        If DisplayPageToggleButton.Pressed Then
            SetCurrentPage(DisplayPagePanel)
        End If
    End Sub

    Private Sub ProofingPageToggleButton_PressedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ProofingPageToggleButton.PressedChanged
        If ProofingPageToggleButton.Pressed Then
            SetCurrentPage(ProofingPagePanel)
        End If
    End Sub


    Private Sub ResourcesPageToggleButton_PressedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ResourcesPageToggleButton.PressedChanged
        If ResourcesPageToggleButton.Pressed Then
            SetCurrentPage(ResourcesPagePanel)
        End If
    End Sub
End Class
End Namespace
