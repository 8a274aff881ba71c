Namespace Quick_Devis.NET
''' <summary>
''' Form to ask user what to do with the observations
''' </summary>
Public Class frmRepairEstimate
    ''' <summary>
    ''' Stays empty if the form is closed from the title bar, since neither button handler runs
    ''' then.
    ''' </summary>
    Public result As String = ""
    Public RemoveBoq As Boolean = False
    Public RemoveOverhead As Boolean = False

    ''' <summary>
    ''' Repair button clicked
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnRepair_Click(sender As Object, e As EventArgs) Handles btnRepair.Click
        ' Closing a modal form without a set DialogResult returns Cancel, so callers must read
        ' this field to tell a repair apart.
        result = "Repair"
        RemoveBoq = chkDeleteBoQ.Checked
        RemoveOverhead = chkDeleteOverhead.Checked
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancel button clicked
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        result = "Cancel"
        ' Cleared so a cancelled dialog never reports a removal request.
        RemoveBoq = False
        RemoveOverhead = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Form is loading
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub frmRepairEstimate_Load(sender As Object, e As EventArgs) Handles Me.Load
        'Set form language to current language
        Localize()
    End Sub

    Private Sub Localize()
        ' Runs on Load, after InitializeComponent, so these texts replace the designer's resource
        ' texts.
        Text = My.Resources.Resources.Repair_Caption
        lblText1.Text = My.Resources.Resources.Repair_Text1
        lblText2.Text = My.Resources.Resources.Repair_Text2
        lblText3.Text = My.Resources.Resources.Repair_Text3
        lblText4.Text = My.Resources.Resources.Repair_Text4
        lblText5.Text = My.Resources.Resources.Repair_Text5
        chkDeleteBoQ.Text = My.Resources.Resources.Repair_DeleteBoQ
        chkDeleteOverhead.Text = My.Resources.Resources.Repair_DeleteOverhead
        chkExport.Text = My.Resources.Resources.Repair_ExportOverhead
        btnRepair.Text = My.Resources.Resources.General_Repair
        btnCancel.Text = My.Resources.Resources.General_Cancel
    End Sub
End Class
End Namespace
