Public NotInheritable Class NoLicense

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Timer1.Enabled = False
        Timer1.Enabled = True
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The timer ticks every second, and 15 ticks of 10 reach the maximum of 150, so the window
        ' closes itself after about 15 seconds.
        ProgressBar1.Value += 10
        If ProgressBar1.Value >= 150 Then
            Me.Dispose()
        End If
    End Sub

    Private Sub NoLicense_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.TopMost = True
    End Sub
End Class
