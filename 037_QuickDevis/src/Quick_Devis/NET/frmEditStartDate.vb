' Dialog for changing the start date of one named set of fields in an estimate. The constructor
' reads that set's info once and shows its date. OK writes the info back only when the date was
' changed, and Cancel simply closes.
Namespace Quick_Devis.NET
Public Class frmEditStartDate

    Dim estimate As QDAPI.Estimate
    Dim SetOfField As String
    Dim Info As QDAPI.Estimate.SetOfFieldInfo

    Sub New(ByVal estimate As QDAPI.Estimate, ByVal SetOfField As String)
        Me.estimate = estimate
        Me.SetOfField = SetOfField
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Info = estimate.GetSetOfFieldInfo(SetOfField)
        Me.DateTimePicker1.Value = Info.StartDate
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Comparing against the stored date skips the write-back when the user confirms without
        ' changing anything.
        If Me.DateTimePicker1.Value <> Info.StartDate Then
            Info.StartDate = Me.DateTimePicker1.Value
            estimate.SetSetOfFieldInfo(SetOfField, Info, True)
        End If
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
End Namespace
