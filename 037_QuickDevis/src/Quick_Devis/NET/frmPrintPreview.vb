' Shows a report in an embedded preview control. The report is passed to the constructor, handed
' to the control when the form loads, and the control is disposed with the form.
Namespace Quick_Devis.NET
Public Class frmPrintPreview
    Dim m_clReport As clReports

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
    Public Sub New(ByVal clReport As clReports)

        ' The report is only stored here. The preview control does not receive it until Load.
        Me.m_clReport = clReport
        ' Le constructeur initialise le design de la forme
        InitializeComponent()
    End Sub
    Private Sub frmPrintPreview_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' This guard avoids a null reference if the control was never created.
        If Not Me.CtrlPrintPreview1 Is Nothing Then
            Me.CtrlPrintPreview1.Dispose()
        End If
    End Sub

    Private Sub frmPrintPreview_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.CtrlPrintPreview1.clReport = Me.m_clReport
    End Sub

    Private Sub CtrlPrintPreview1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtrlPrintPreview1.Load

    End Sub
End Class
End Namespace
