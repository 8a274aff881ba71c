Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGanttAdjustResources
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGanttAdjustResources))
        Me.rbCreateNew = New System.Windows.Forms.RadioButton()
        Me.rbUseExisting = New System.Windows.Forms.RadioButton()
        Me.chkRemoveNotNeeded = New System.Windows.Forms.CheckBox()
        Me.chkAdaptRate = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'rbCreateNew
        '
        resources.ApplyResources(Me.rbCreateNew, "rbCreateNew")
        Me.rbCreateNew.Name = "rbCreateNew"
        Me.rbCreateNew.UseVisualStyleBackColor = True
        '
        'rbUseExisting
        '
        resources.ApplyResources(Me.rbUseExisting, "rbUseExisting")
        Me.rbUseExisting.Checked = True
        Me.rbUseExisting.Name = "rbUseExisting"
        Me.rbUseExisting.TabStop = True
        Me.rbUseExisting.UseVisualStyleBackColor = True
        '
        'chkRemoveNotNeeded
        '
        resources.ApplyResources(Me.chkRemoveNotNeeded, "chkRemoveNotNeeded")
        Me.chkRemoveNotNeeded.Name = "chkRemoveNotNeeded"
        Me.chkRemoveNotNeeded.UseVisualStyleBackColor = True
        '
        'chkAdaptRate
        '
        resources.ApplyResources(Me.chkAdaptRate, "chkAdaptRate")
        Me.chkAdaptRate.Name = "chkAdaptRate"
        Me.chkAdaptRate.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmGanttAdjustResources
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.chkAdaptRate)
        Me.Controls.Add(Me.chkRemoveNotNeeded)
        Me.Controls.Add(Me.rbUseExisting)
        Me.Controls.Add(Me.rbCreateNew)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGanttAdjustResources"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents rbCreateNew As RadioButton
    Friend WithEvents rbUseExisting As RadioButton
    Friend WithEvents chkRemoveNotNeeded As CheckBox
    Friend WithEvents chkAdaptRate As CheckBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
End Namespace
