Imports QDAPI.clReadCurves

''' <summary>
''' Asks which kind of curve a new curve is. The list order is fixed: points, relative percent,
''' drawn curve, peaks, monthly percent. Canceled stays True unless OK is pressed.
''' </summary>
Public Class TypeOfCurve

    Friend Canceled As Boolean = True

    ''' <summary>
    ''' The kind matching the selected line of the list.
    ''' </summary>
    Friend ReadOnly Property SelectedTypeOfCurve As TypeOfRepartitionCurve
        Get
            Select Case ListBox1.SelectedIndex
                Case 0
                    Return TypeOfRepartitionCurve.PointsCurve
                Case 1
                    Return TypeOfRepartitionCurve.RelativePercentCurve
                Case 3
                    Return TypeOfRepartitionCurve.PeaksCurve
                Case 4
                    Return TypeOfRepartitionCurve.MonthlyPercentRepartitionCurve
                Case Else
                    Return TypeOfRepartitionCurve.GraphicCurve
            End Select
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        ListBox1.Items.AddRange(New Object() {My.Resources.TypePointsCurve, My.Resources.TypeRelativePercentCurve,
                                              My.Resources.TypeGraphicCurve, My.Resources.TypePeaksCurve,
                                              My.Resources.TypeMonthlyPercentCurve})
        ListBox1.SelectedIndex = 2
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Canceled = False
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Canceled = True
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
        If ListBox1.SelectedIndex >= 0 Then ButtonOK_Click(sender, e)
    End Sub

End Class
