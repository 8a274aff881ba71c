<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFastAccess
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFastAccess))
        Me.lblHit = New System.Windows.Forms.Label()
        Me.lstDbases = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'lblHit
        '
        resources.ApplyResources(Me.lblHit, "lblHit")
        Me.lblHit.Name = "lblHit"
        '
        'lstDbases
        '
        resources.ApplyResources(Me.lstDbases, "lstDbases")
        Me.lstDbases.FormattingEnabled = True
        Me.lstDbases.Name = "lstDbases"
        '
        'frmFastAccess
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.lstDbases)
        Me.Controls.Add(Me.lblHit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFastAccess"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblHit As Label
    Friend WithEvents lstDbases As ListBox
End Class
