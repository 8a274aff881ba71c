Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExportGantt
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExportGantt))
        Me.chkAddWork = New System.Windows.Forms.CheckBox()
        Me.chkUsePP2015 = New System.Windows.Forms.CheckBox()
        Me.cmbTaskType = New System.Windows.Forms.ComboBox()
        Me.lblNrOfResources = New System.Windows.Forms.Label()
        Me.txtNrOfResources = New System.Windows.Forms.TextBox()
        Me.chkAssignResources = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.grpInfo = New System.Windows.Forms.GroupBox()
        Me.chkAddSetOfField = New System.Windows.Forms.CheckBox()
        Me.chkResourceManagement = New System.Windows.Forms.CheckBox()
        Me.grpInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkAddWork
        '
        resources.ApplyResources(Me.chkAddWork, "chkAddWork")
        Me.chkAddWork.Name = "chkAddWork"
        Me.chkAddWork.UseVisualStyleBackColor = True
        '
        'chkUsePP2015
        '
        resources.ApplyResources(Me.chkUsePP2015, "chkUsePP2015")
        Me.chkUsePP2015.Name = "chkUsePP2015"
        Me.chkUsePP2015.UseVisualStyleBackColor = True
        '
        'cmbTaskType
        '
        Me.cmbTaskType.FormattingEnabled = True
        Me.cmbTaskType.Items.AddRange(New Object() {resources.GetString("cmbTaskType.Items"), resources.GetString("cmbTaskType.Items1"), resources.GetString("cmbTaskType.Items2"), resources.GetString("cmbTaskType.Items3")})
        resources.ApplyResources(Me.cmbTaskType, "cmbTaskType")
        Me.cmbTaskType.Name = "cmbTaskType"
        '
        'lblNrOfResources
        '
        resources.ApplyResources(Me.lblNrOfResources, "lblNrOfResources")
        Me.lblNrOfResources.Name = "lblNrOfResources"
        '
        'txtNrOfResources
        '
        resources.ApplyResources(Me.txtNrOfResources, "txtNrOfResources")
        Me.txtNrOfResources.Name = "txtNrOfResources"
        '
        'chkAssignResources
        '
        resources.ApplyResources(Me.chkAssignResources, "chkAssignResources")
        Me.chkAssignResources.Name = "chkAssignResources"
        Me.chkAssignResources.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'grpInfo
        '
        Me.grpInfo.Controls.Add(Me.chkAddSetOfField)
        Me.grpInfo.Controls.Add(Me.cmbTaskType)
        Me.grpInfo.Controls.Add(Me.chkAssignResources)
        Me.grpInfo.Controls.Add(Me.txtNrOfResources)
        Me.grpInfo.Controls.Add(Me.lblNrOfResources)
        resources.ApplyResources(Me.grpInfo, "grpInfo")
        Me.grpInfo.Name = "grpInfo"
        Me.grpInfo.TabStop = False
        '
        'chkAddSetOfField
        '
        resources.ApplyResources(Me.chkAddSetOfField, "chkAddSetOfField")
        Me.chkAddSetOfField.Name = "chkAddSetOfField"
        Me.chkAddSetOfField.UseVisualStyleBackColor = True
        '
        'chkResourceManagement
        '
        resources.ApplyResources(Me.chkResourceManagement, "chkResourceManagement")
        Me.chkResourceManagement.Name = "chkResourceManagement"
        Me.chkResourceManagement.UseVisualStyleBackColor = True
        '
        'frmExportGantt
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.grpInfo)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.chkResourceManagement)
        Me.Controls.Add(Me.chkUsePP2015)
        Me.Controls.Add(Me.chkAddWork)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExportGantt"
        Me.grpInfo.ResumeLayout(False)
        Me.grpInfo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkAddWork As CheckBox
    Friend WithEvents chkUsePP2015 As CheckBox
    Friend WithEvents cmbTaskType As ComboBox
    Friend WithEvents lblNrOfResources As Label
    Friend WithEvents txtNrOfResources As TextBox
    Friend WithEvents chkAssignResources As CheckBox
    Friend WithEvents btnOK As Button
    Friend WithEvents grpInfo As GroupBox
    Friend WithEvents chkAddSetOfField As CheckBox
    Friend WithEvents chkResourceManagement As CheckBox
End Class
End Namespace
