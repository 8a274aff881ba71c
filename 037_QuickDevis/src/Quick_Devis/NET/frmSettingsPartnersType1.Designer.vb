Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettingsPartnersType1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettingsPartnersType1))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LabelPath = New System.Windows.Forms.Label()
        Me.LabelDatabase = New System.Windows.Forms.Label()
        Me.ButtonSelectDatabase = New System.Windows.Forms.Button()
        Me.CheckBoxImportArticles = New System.Windows.Forms.CheckBox()
        Me.CheckBoxComputeCosts = New System.Windows.Forms.CheckBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'LabelPath
        '
        resources.ApplyResources(Me.LabelPath, "LabelPath")
        Me.LabelPath.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.LabelPath.Name = "LabelPath"
        '
        'LabelDatabase
        '
        resources.ApplyResources(Me.LabelDatabase, "LabelDatabase")
        Me.LabelDatabase.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.LabelDatabase.Name = "LabelDatabase"
        '
        'ButtonSelectDatabase
        '
        resources.ApplyResources(Me.ButtonSelectDatabase, "ButtonSelectDatabase")
        Me.ButtonSelectDatabase.Name = "ButtonSelectDatabase"
        Me.ButtonSelectDatabase.UseVisualStyleBackColor = True
        '
        'CheckBoxImportArticles
        '
        resources.ApplyResources(Me.CheckBoxImportArticles, "CheckBoxImportArticles")
        Me.CheckBoxImportArticles.Checked = True
        Me.CheckBoxImportArticles.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxImportArticles.Name = "CheckBoxImportArticles"
        Me.CheckBoxImportArticles.UseVisualStyleBackColor = True
        '
        'CheckBoxComputeCosts
        '
        resources.ApplyResources(Me.CheckBoxComputeCosts, "CheckBoxComputeCosts")
        Me.CheckBoxComputeCosts.Checked = True
        Me.CheckBoxComputeCosts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxComputeCosts.Name = "CheckBoxComputeCosts"
        Me.CheckBoxComputeCosts.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        resources.ApplyResources(Me.ButtonOK, "ButtonOK")
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.ButtonCancel, "ButtonCancel")
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'frmSettingsPartnersType1
        '
        Me.AcceptButton = Me.ButtonOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.CheckBoxComputeCosts)
        Me.Controls.Add(Me.CheckBoxImportArticles)
        Me.Controls.Add(Me.ButtonSelectDatabase)
        Me.Controls.Add(Me.LabelDatabase)
        Me.Controls.Add(Me.LabelPath)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmSettingsPartnersType1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LabelPath As System.Windows.Forms.Label
    Friend WithEvents LabelDatabase As System.Windows.Forms.Label
    Friend WithEvents ButtonSelectDatabase As System.Windows.Forms.Button
    Friend WithEvents CheckBoxImportArticles As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxComputeCosts As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
End Namespace
