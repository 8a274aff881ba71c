<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmHelpOnFilter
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHelpOnFilter))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblFunDesc7 = New System.Windows.Forms.Label()
        Me.lblFunDesc6 = New System.Windows.Forms.Label()
        Me.lblFunDesc5 = New System.Windows.Forms.Label()
        Me.lblFunDesc4 = New System.Windows.Forms.Label()
        Me.lblFunDesc3 = New System.Windows.Forms.Label()
        Me.lblFunDesc2 = New System.Windows.Forms.Label()
        Me.lblFunDesc1 = New System.Windows.Forms.Label()
        Me.lblFun7 = New System.Windows.Forms.Label()
        Me.lblFun6 = New System.Windows.Forms.Label()
        Me.lblFun5 = New System.Windows.Forms.Label()
        Me.lblFun4 = New System.Windows.Forms.Label()
        Me.lblFun3 = New System.Windows.Forms.Label()
        Me.lblFun2 = New System.Windows.Forms.Label()
        Me.lblFun1 = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnClearFiltersList = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblFunDesc7)
        Me.GroupBox1.Controls.Add(Me.lblFunDesc6)
        Me.GroupBox1.Controls.Add(Me.lblFunDesc5)
        Me.GroupBox1.Controls.Add(Me.lblFunDesc4)
        Me.GroupBox1.Controls.Add(Me.lblFunDesc3)
        Me.GroupBox1.Controls.Add(Me.lblFunDesc2)
        Me.GroupBox1.Controls.Add(Me.lblFunDesc1)
        Me.GroupBox1.Controls.Add(Me.lblFun7)
        Me.GroupBox1.Controls.Add(Me.lblFun6)
        Me.GroupBox1.Controls.Add(Me.lblFun5)
        Me.GroupBox1.Controls.Add(Me.lblFun4)
        Me.GroupBox1.Controls.Add(Me.lblFun3)
        Me.GroupBox1.Controls.Add(Me.lblFun2)
        Me.GroupBox1.Controls.Add(Me.lblFun1)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'lblFunDesc7
        '
        resources.ApplyResources(Me.lblFunDesc7, "lblFunDesc7")
        Me.lblFunDesc7.Name = "lblFunDesc7"
        '
        'lblFunDesc6
        '
        resources.ApplyResources(Me.lblFunDesc6, "lblFunDesc6")
        Me.lblFunDesc6.Name = "lblFunDesc6"
        '
        'lblFunDesc5
        '
        resources.ApplyResources(Me.lblFunDesc5, "lblFunDesc5")
        Me.lblFunDesc5.Name = "lblFunDesc5"
        '
        'lblFunDesc4
        '
        resources.ApplyResources(Me.lblFunDesc4, "lblFunDesc4")
        Me.lblFunDesc4.Name = "lblFunDesc4"
        '
        'lblFunDesc3
        '
        resources.ApplyResources(Me.lblFunDesc3, "lblFunDesc3")
        Me.lblFunDesc3.Name = "lblFunDesc3"
        '
        'lblFunDesc2
        '
        resources.ApplyResources(Me.lblFunDesc2, "lblFunDesc2")
        Me.lblFunDesc2.Name = "lblFunDesc2"
        '
        'lblFunDesc1
        '
        resources.ApplyResources(Me.lblFunDesc1, "lblFunDesc1")
        Me.lblFunDesc1.Name = "lblFunDesc1"
        '
        'lblFun7
        '
        resources.ApplyResources(Me.lblFun7, "lblFun7")
        Me.lblFun7.Name = "lblFun7"
        '
        'lblFun6
        '
        resources.ApplyResources(Me.lblFun6, "lblFun6")
        Me.lblFun6.Name = "lblFun6"
        '
        'lblFun5
        '
        resources.ApplyResources(Me.lblFun5, "lblFun5")
        Me.lblFun5.Name = "lblFun5"
        '
        'lblFun4
        '
        resources.ApplyResources(Me.lblFun4, "lblFun4")
        Me.lblFun4.Name = "lblFun4"
        '
        'lblFun3
        '
        resources.ApplyResources(Me.lblFun3, "lblFun3")
        Me.lblFun3.Name = "lblFun3"
        '
        'lblFun2
        '
        resources.ApplyResources(Me.lblFun2, "lblFun2")
        Me.lblFun2.Name = "lblFun2"
        '
        'lblFun1
        '
        resources.ApplyResources(Me.lblFun1, "lblFun1")
        Me.lblFun1.Name = "lblFun1"
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnClearFiltersList
        '
        resources.ApplyResources(Me.btnClearFiltersList, "btnClearFiltersList")
        Me.btnClearFiltersList.Name = "btnClearFiltersList"
        Me.btnClearFiltersList.UseVisualStyleBackColor = True
        '
        'frmHelpOnFilter
        '
        Me.AcceptButton = Me.btnClose
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnClose
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnClearFiltersList)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmHelpOnFilter"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblFunDesc7 As System.Windows.Forms.Label
    Friend WithEvents lblFunDesc6 As System.Windows.Forms.Label
    Friend WithEvents lblFunDesc5 As System.Windows.Forms.Label
    Friend WithEvents lblFunDesc4 As System.Windows.Forms.Label
    Friend WithEvents lblFunDesc3 As System.Windows.Forms.Label
    Friend WithEvents lblFunDesc2 As System.Windows.Forms.Label
    Friend WithEvents lblFunDesc1 As System.Windows.Forms.Label
    Friend WithEvents lblFun7 As System.Windows.Forms.Label
    Friend WithEvents lblFun6 As System.Windows.Forms.Label
    Friend WithEvents lblFun5 As System.Windows.Forms.Label
    Friend WithEvents lblFun4 As System.Windows.Forms.Label
    Friend WithEvents lblFun3 As System.Windows.Forms.Label
    Friend WithEvents lblFun2 As System.Windows.Forms.Label
    Friend WithEvents lblFun1 As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnClearFiltersList As System.Windows.Forms.Button
End Class
