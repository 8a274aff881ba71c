' Dialog for changing the number of periods of one named set of fields in an estimate. The
' constructor reads the set's current info and bounds the spin box by its main and sub period. OK
' writes a changed value back through the estimate, first counting stored detail rows that the
' smaller layout would leave out and asking the user to confirm if any exist.
Imports System.Data.SQLite
Namespace Quick_Devis.NET
Public Class frmEditNrOfPositions
    Private estimate As QDAPI.Estimate
    Private SetOfField As String
    Private Info As QDAPI.Estimate.SetOfFieldInfo
    Public Sub New(ByVal estimate As QDAPI.Estimate, ByVal SetOfField As String)
        Me.estimate = estimate
        Me.SetOfField = SetOfField
        InitializeComponent()
        Info = estimate.GetSetOfFieldInfo(SetOfField)
        ' The spin box starts at the stored period count; the lower limit is 2, or 3 when DataType
        ' is 0 and the sub period is days.
        NumericUpDown1.Value = Info.Periods
        NumericUpDown1.Minimum = 2
        If Info.DataType = 0 AndAlso Info.SubPeriod = QDAPI.EPeriod.em_Day Then
            NumericUpDown1.Minimum = 3
        End If
        ' The upper limit depends on the pair of main and sub period; a pair not listed keeps the
        ' control's own limit.
        Dim iMax As Integer = 0
        ' For example, a month main period with a weeks sub period caps the count at 10.
        Select Case Info.MainPeriod
            Case QDAPI.EPeriod.ep_Year
                Select Case Info.SubPeriod
                    Case QDAPI.EPeriod.ep_SemiAnnual
                        iMax = 7
                    Case QDAPI.EPeriod.em_Day
                        iMax = 75
                End Select
            Case QDAPI.EPeriod.ep_SemiAnnual
                Select Case Info.SubPeriod
                    Case QDAPI.EPeriod.ep_Trimester
                        iMax = 18
                    Case QDAPI.EPeriod.ep_bimonth
                        iMax = 6
                    Case QDAPI.EPeriod.em_Day
                        iMax = 75
                End Select
            Case QDAPI.EPeriod.ep_Trimester
                Select Case Info.SubPeriod
                    Case QDAPI.EPeriod.ep_bimonth
                        iMax = 25
                    Case QDAPI.EPeriod.em_Day
                        iMax = 75
                End Select
            Case QDAPI.EPeriod.ep_bimonth
                Select Case Info.SubPeriod
                    Case QDAPI.EPeriod.em_Weeks
                        iMax = 2
                    Case QDAPI.EPeriod.em_Day
                        iMax = 75
                End Select
            Case QDAPI.EPeriod.ep_Month
                Select Case Info.SubPeriod
                    Case QDAPI.EPeriod.em_Weeks
                        iMax = 10
                    Case QDAPI.EPeriod.em_Day
                        iMax = 75
                End Select
            Case QDAPI.EPeriod.em_Weeks
                Select Case Info.SubPeriod
                    Case QDAPI.EPeriod.em_Day
                        iMax = 75
                End Select
        End Select
        If iMax > 0 Then NumericUpDown1.Maximum = iMax
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If NumericUpDown1.Value <> Info.Periods Then
            ' Changes go into the clone, so Info still gives the current layout for the comparison
            ' below.
            Dim temp As QDAPI.Estimate.SetOfFieldInfo = Info.Clone()
            temp.Periods = CInt(NumericUpDown1.Value)
            Dim TextValues1 As String(,), TextValues2 As String(,)
            TextValues1 = QDAPI.SetPlannerCols.GetTextValuesForRow(Info, QDAPI.Common.EShowInHeader.PLDetail)
            TextValues2 = QDAPI.SetPlannerCols.GetTextValuesForRow(temp, QDAPI.Common.EShowInHeader.PLDetail)
            ' Only a layout with fewer rows can leave stored data out: if the old upper bound is 9
            ' and the new one is 5, the query counts rows whose Position is above 5.
            If TextValues2.GetUpperBound(0) < TextValues1.GetUpperBound(0) Then
                Using CommandRecords As SQLiteCommand = New SQLiteCommand("Select count(*) from DataMinutesPLDetail where SetOfFields  = @SetOfField AND Position > " & TextValues2.GetUpperBound(0), estimate.EstimateConnection)
                CommandRecords.Parameters.AddWithValue("@SetOfField", SetOfField)

                Dim count As Integer = CInt(CommandRecords.ExecuteScalar())
                If count > 0 Then
                    Dim UserResponse As MsgBoxResult = MdlCommonQDV.MsgBox(My.Resources.Resources.DecreasingNrOfPeriods, MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.Yes)
                    ' Answering No leaves without saving and keeps the dialog open.
                    If UserResponse = MsgBoxResult.No Then Exit Sub
                End If
                End Using
            End If
            ' Reached only when the count differs and either no rows are affected or the user
            ' agreed.
            estimate.SetSetOfFieldInfo(SetOfField, temp, True)
        End If

        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Closes without writing anything to the estimate.
        Me.Close()
    End Sub
End Class
End Namespace
