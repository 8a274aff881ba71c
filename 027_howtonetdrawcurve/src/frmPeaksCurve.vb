' Shows a dialog where the user picks a peak-curve period length from 1 to 100, a period unit, and
' whether the curve starts immediately or after one period. The constructor fills the three combo
' boxes and preselects the values passed in. Button1 copies the chosen values into the public
' fields and closes the dialog. Button2 closes the dialog without changing them. The constructor
' never writes the fields, so after Button2 they keep their initial values rather than the
' constructor arguments.
Imports Ixdaza.CommonApi

Public Class frmPeaksCurve

    ''' <summary>
    ''' Stays -1 until Button1 is clicked, so the caller can tell a confirmed choice from a dialog
    ''' closed without confirming.
    ''' </summary>
    Public selectedPeriod As Integer = -1
    Public selectedPeriodUnit As PeakCurveUnit = PeakCurveUnit.Month
    Public selectedStartAfterPeriod As Boolean = False

    Public Sub New(theSelectedPeriod As Integer, theSelectedPeriodUnit As PeakCurveUnit, startAfterPeriod As Boolean)
        InitializeComponent()
        ComboBoxPeriod.Items.Clear()
        For i As Integer = 1 To 100
            ComboBoxPeriod.Items.Add(i.ToString())
        Next
        ' Clamps the period into 1..100 so that index theSelectedPeriod - 1 is valid. For example,
        ' 0 becomes index 0 and 250 becomes index 99.
        If theSelectedPeriod < 1 Then
            theSelectedPeriod = 1
        End If
        If theSelectedPeriod > 100 Then
            theSelectedPeriod = 100
        End If
        ComboBoxPeriod.SelectedIndex = theSelectedPeriod - 1

        ' Item order must match the indices in the Select Case below and the text comparisons in
        ' Button1_Click.
        ComboBoxUnit.Items.Clear()
        ComboBoxUnit.Items.Add(My.Resources.Day)
        ComboBoxUnit.Items.Add(My.Resources.Week)
        ComboBoxUnit.Items.Add(My.Resources.Month)
        ComboBoxUnit.Items.Add(My.Resources.Quarter)
        ComboBoxUnit.Items.Add(My.Resources.Quadrimester)
        ComboBoxUnit.Items.Add(My.Resources.Semester)
        ComboBoxUnit.Items.Add(My.Resources.Year)
        ComboBoxUnit.Items.Add(My.Resources.Decade)
        Select Case theSelectedPeriodUnit
            Case PeakCurveUnit.Day
                ComboBoxUnit.SelectedIndex = 0
                Exit Select
            Case PeakCurveUnit.Week
                ComboBoxUnit.SelectedIndex = 1
                Exit Select
            Case PeakCurveUnit.Month
                ComboBoxUnit.SelectedIndex = 2
                Exit Select
            Case PeakCurveUnit.Quarter
                ComboBoxUnit.SelectedIndex = 3
                Exit Select
            Case PeakCurveUnit.Quadrimester
                ComboBoxUnit.SelectedIndex = 4
                Exit Select
            Case PeakCurveUnit.Semester
                ComboBoxUnit.SelectedIndex = 5
                Exit Select
            Case PeakCurveUnit.Year
                ComboBoxUnit.SelectedIndex = 6
                Exit Select
            Case PeakCurveUnit.Decade
                ComboBoxUnit.SelectedIndex = 7
                Exit Select
            ' An unlisted unit falls back to Month at index 2.
            Case Else
                ComboBoxUnit.SelectedIndex = 2
        End Select

        ComboBoxStart.Items.Clear()
        ComboBoxStart.Items.Add(My.Resources.Startimmediately)
        ComboBoxStart.Items.Add(My.Resources.StartAfterPeriod)
        If startAfterPeriod Then
            ComboBoxStart.SelectedIndex = 1
        Else
            ComboBoxStart.SelectedIndex = 0
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Reads the text rather than SelectedIndex, which works because item i - 1 holds the text
        ' of i.
        selectedPeriod = CInt(ComboBoxPeriod.Text)

        Dim unit As String = ComboBoxUnit.Text

        ' Matches the unit by its localized display text. If nothing matches, selectedPeriodUnit
        ' keeps its previous value.
        If unit = My.Resources.Day Then
            selectedPeriodUnit = PeakCurveUnit.Day
        ElseIf unit = My.Resources.Week Then
            selectedPeriodUnit = PeakCurveUnit.Week
        ElseIf unit = My.Resources.Month Then
            selectedPeriodUnit = PeakCurveUnit.Month
        ElseIf unit = My.Resources.Quarter Then
            selectedPeriodUnit = PeakCurveUnit.Quarter
        ElseIf unit = My.Resources.Quadrimester Then
            selectedPeriodUnit = PeakCurveUnit.Quadrimester
        ElseIf unit = My.Resources.Semester Then
            selectedPeriodUnit = PeakCurveUnit.Semester
        ElseIf unit = My.Resources.Year Then
            selectedPeriodUnit = PeakCurveUnit.Year
        ElseIf unit = My.Resources.Decade Then
            selectedPeriodUnit = PeakCurveUnit.Decade
        End If

        ' Index 0 is Startimmediately. Any other index means the curve starts after the period.
        If ComboBoxStart.SelectedIndex = 0 Then
            selectedStartAfterPeriod = False
        Else
            selectedStartAfterPeriod = True
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes without updating the public fields.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
