' Dialog that collects Gantt export options into public fields. The add-work and
' resource-management check boxes exclude each other, so checking either clears the other. OK
' copies the control states into the fields and closes the form.
Namespace Quick_Devis.NET
Public Class frmExportGantt
    Public UsePP2015 As Boolean
    Public TaskType As KS.Gantt.TaskItem.TaskTypes
    Public NrOfResources As Integer
    Public AssignResources As Boolean
    Public AddWork As Boolean
    Public AddSetOfField As Boolean
    Public ResourceManagement As Boolean


    Private Sub chkAddWork_CheckedChanged(sender As Object, e As EventArgs) Handles chkAddWork.CheckedChanged
        ' The grpInfo group is shown only while add-work is checked.
        grpInfo.Visible = chkAddWork.Checked
        If chkAddWork.Checked Then chkResourceManagement.Checked = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        UsePP2015 = chkUsePP2015.Checked
        AddWork = chkAddWork.Checked
        ResourceManagement = chkResourceManagement.Checked

        ' When add-work is off, TaskType, NrOfResources, AssignResources and AddSetOfField keep
        ' their earlier values.
        If AddWork Then
            ' The text is lowered before matching, so "Fixed Units" matches too. Any other text,
            ' including an empty box, gives WorkFixedWork.
            Select Case cmbTaskType.Text.ToLower
                Case "static task"
                    TaskType = KS.Gantt.TaskItem.TaskTypes.Task
                Case "fixed duration"
                    TaskType = KS.Gantt.TaskItem.TaskTypes.WorkFixedDuration
                Case "fixed units"
                    TaskType = KS.Gantt.TaskItem.TaskTypes.WorkFixedUnits
                Case Else
                    TaskType = KS.Gantt.TaskItem.TaskTypes.WorkFixedWork
            End Select
            ' Text that is not numeric gives 0, so "abc" becomes 0 and "4" becomes 4.
            If IsNumeric(txtNrOfResources.Text) Then
                NrOfResources = CInt(txtNrOfResources.Text)
            Else
                NrOfResources = 0
            End If
            AssignResources = chkAssignResources.Checked
            AddSetOfField = chkAddSetOfField.Checked
        End If

        Me.Close()
    End Sub

    Private Sub chkResourceManagement_CheckedChanged(sender As Object, e As EventArgs) Handles chkResourceManagement.CheckedChanged
        If chkResourceManagement.Checked Then chkAddWork.Checked = False
    End Sub
End Class
End Namespace
