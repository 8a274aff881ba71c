Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmRepairEstimate
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRepairEstimate))
        Me.chkDeleteBoQ = New System.Windows.Forms.CheckBox()
        Me.chkDeleteOverhead = New System.Windows.Forms.CheckBox()
        Me.chkExport = New System.Windows.Forms.CheckBox()
        Me.btnRepair = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblText1 = New System.Windows.Forms.Label()
        Me.lblText2 = New System.Windows.Forms.Label()
        Me.lblText3 = New System.Windows.Forms.Label()
        Me.lblText4 = New System.Windows.Forms.Label()
        Me.lblText5 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'chkDeleteBoQ
        '
        resources.ApplyResources(Me.chkDeleteBoQ, "chkDeleteBoQ")
        Me.chkDeleteBoQ.Name = "chkDeleteBoQ"
        Me.chkDeleteBoQ.UseVisualStyleBackColor = True
        '
        'chkDeleteOverhead
        '
        resources.ApplyResources(Me.chkDeleteOverhead, "chkDeleteOverhead")
        Me.chkDeleteOverhead.Name = "chkDeleteOverhead"
        Me.chkDeleteOverhead.UseVisualStyleBackColor = True
        '
        'chkExport
        '
        resources.ApplyResources(Me.chkExport, "chkExport")
        Me.chkExport.Name = "chkExport"
        Me.chkExport.UseVisualStyleBackColor = True
        '
        'btnRepair
        '
        resources.ApplyResources(Me.btnRepair, "btnRepair")
        Me.btnRepair.Name = "btnRepair"
        Me.btnRepair.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblText1
        '
        resources.ApplyResources(Me.lblText1, "lblText1")
        Me.lblText1.Name = "lblText1"
        '
        'lblText2
        '
        resources.ApplyResources(Me.lblText2, "lblText2")
        Me.lblText2.Name = "lblText2"
        '
        'lblText3
        '
        resources.ApplyResources(Me.lblText3, "lblText3")
        Me.lblText3.Name = "lblText3"
        '
        'lblText4
        '
        resources.ApplyResources(Me.lblText4, "lblText4")
        Me.lblText4.Name = "lblText4"
        '
        'lblText5
        '
        resources.ApplyResources(Me.lblText5, "lblText5")
        Me.lblText5.Name = "lblText5"
        '
        'frmRepairEstimate
        '
        Me.AcceptButton = Me.btnRepair
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.lblText5)
        Me.Controls.Add(Me.lblText4)
        Me.Controls.Add(Me.lblText3)
        Me.Controls.Add(Me.lblText2)
        Me.Controls.Add(Me.lblText1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnRepair)
        Me.Controls.Add(Me.chkExport)
        Me.Controls.Add(Me.chkDeleteOverhead)
        Me.Controls.Add(Me.chkDeleteBoQ)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRepairEstimate"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents chkDeleteBoQ As CheckBox
    Friend WithEvents chkDeleteOverhead As CheckBox
    Friend WithEvents chkExport As CheckBox
    Friend WithEvents btnRepair As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents lblText1 As Label
    Friend WithEvents lblText2 As Label
    Friend WithEvents lblText3 As Label
    Friend WithEvents lblText4 As Label
    Friend WithEvents lblText5 As Label
End Class
End Namespace
