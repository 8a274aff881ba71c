Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPromptSyncMode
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPromptSyncMode))
        Me.rbParent = New System.Windows.Forms.RadioButton()
        Me.rbChild = New System.Windows.Forms.RadioButton()
        Me.rbParentThenChild = New System.Windows.Forms.RadioButton()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'rbParent
        '
        resources.ApplyResources(Me.rbParent, "rbParent")
        Me.rbParent.Checked = True
        Me.rbParent.Name = "rbParent"
        Me.rbParent.TabStop = True
        Me.rbParent.UseVisualStyleBackColor = True
        '
        'rbChild
        '
        resources.ApplyResources(Me.rbChild, "rbChild")
        Me.rbChild.Name = "rbChild"
        Me.rbChild.UseVisualStyleBackColor = True
        '
        'rbParentThenChild
        '
        resources.ApplyResources(Me.rbParentThenChild, "rbParentThenChild")
        Me.rbParentThenChild.Name = "rbParentThenChild"
        Me.rbParentThenChild.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'frmPromptSyncMode
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.rbParentThenChild)
        Me.Controls.Add(Me.rbChild)
        Me.Controls.Add(Me.rbParent)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPromptSyncMode"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rbParent As RadioButton
    Friend WithEvents rbChild As RadioButton
    Friend WithEvents rbParentThenChild As RadioButton
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
End Namespace
