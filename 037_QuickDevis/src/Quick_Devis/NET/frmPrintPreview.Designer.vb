Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintPreview
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrintPreview))
        Me.CtrlPrintPreview1 = New Quick_Devis.NET.ctrlPrintPreview()
        Me.SuspendLayout()
        '
        'CtrlPrintPreview1
        '
        Me.CtrlPrintPreview1.clReport = Nothing
        resources.ApplyResources(Me.CtrlPrintPreview1, "CtrlPrintPreview1")
        Me.CtrlPrintPreview1.Name = "CtrlPrintPreview1"
        '
        'frmPrintPreview
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.CtrlPrintPreview1)
        Me.Name = "frmPrintPreview"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CtrlPrintPreview1 As ctrlPrintPreview
End Class
End Namespace
