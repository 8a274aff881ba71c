Imports System.Windows.Forms

Public NotInheritable Class WarnNoLicense

    ''' <summary>
    ''' The designer starts the timer at 10 seconds; it is stopped here and restarted at 15 seconds,
    ''' after sizing.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Timer1.Enabled = False
        FormFontAndScaleFixer.FixFont(Me)
        FormFontAndScaleFixer.FixDpiScale(Me)
        Dim iMonWidth As Integer = Screen.PrimaryScreen.Bounds.Width
        Dim iMonHeight As Integer = Screen.PrimaryScreen.Bounds.Height
        Me.Top = 20
        ' Sets the position 20 pixels from the top-right corner of the primary screen. This must
        ' follow the font and DPI fixes because they can change Width.
        Me.Left = iMonWidth - Me.Width - 20
        Timer1.Interval = 15000
        Timer1.Enabled = True

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False ' Shows this form for about 15 seconds through this timer. After this time it disappears.
        ' Disposing closes the form for good; a new instance is needed to show the warning again.
        Me.Dispose()
    End Sub

    Private Sub AboutBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.TopMost = True
    End Sub
End Class
