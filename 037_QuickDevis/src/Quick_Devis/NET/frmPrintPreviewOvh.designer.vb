Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintPreviewOvh
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrintPreviewOvh))
        Me.CtrlPrintPreview1 = New Quick_Devis.NET.ctrlPrintPreviewOvh()
        Me.SuspendLayout()
        '
        'CtrlPrintPreview1
        '
        resources.ApplyResources(Me.CtrlPrintPreview1, "CtrlPrintPreview1")
        Me.CtrlPrintPreview1.clReport = Nothing
        Me.CtrlPrintPreview1.Name = "CtrlPrintPreview1"
        '
        'frmPrintPreviewOvh
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.CtrlPrintPreview1)
        Me.Name = "frmPrintPreviewOvh"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CtrlPrintPreview1 As ctrlPrintPreviewOvh
End Class
End Namespace
