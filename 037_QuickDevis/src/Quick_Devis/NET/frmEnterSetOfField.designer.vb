Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEnterSetOfField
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEnterSetOfField))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkTotalTime = New System.Windows.Forms.CheckBox()
        Me.chkEfficiency = New System.Windows.Forms.CheckBox()
        Me.chkGrossTime = New System.Windows.Forms.CheckBox()
        Me.chkNegotiation = New System.Windows.Forms.CheckBox()
        Me.chkCostAfterRebate = New System.Windows.Forms.CheckBox()
        Me.chkRebate = New System.Windows.Forms.CheckBox()
        Me.chkPublicCost = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbSetOfFields = New Elegant.Ui.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.chkTotalTime)
        Me.Panel1.Controls.Add(Me.chkEfficiency)
        Me.Panel1.Controls.Add(Me.chkGrossTime)
        Me.Panel1.Controls.Add(Me.chkNegotiation)
        Me.Panel1.Controls.Add(Me.chkCostAfterRebate)
        Me.Panel1.Controls.Add(Me.chkRebate)
        Me.Panel1.Controls.Add(Me.chkPublicCost)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.cmbSetOfFields)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'chkTotalTime
        '
        resources.ApplyResources(Me.chkTotalTime, "chkTotalTime")
        Me.chkTotalTime.Name = "chkTotalTime"
        Me.chkTotalTime.UseVisualStyleBackColor = True
        '
        'chkEfficiency
        '
        resources.ApplyResources(Me.chkEfficiency, "chkEfficiency")
        Me.chkEfficiency.Name = "chkEfficiency"
        Me.chkEfficiency.UseVisualStyleBackColor = True
        '
        'chkGrossTime
        '
        resources.ApplyResources(Me.chkGrossTime, "chkGrossTime")
        Me.chkGrossTime.Name = "chkGrossTime"
        Me.chkGrossTime.UseVisualStyleBackColor = True
        '
        'chkNegotiation
        '
        resources.ApplyResources(Me.chkNegotiation, "chkNegotiation")
        Me.chkNegotiation.Name = "chkNegotiation"
        Me.chkNegotiation.UseVisualStyleBackColor = True
        '
        'chkCostAfterRebate
        '
        resources.ApplyResources(Me.chkCostAfterRebate, "chkCostAfterRebate")
        Me.chkCostAfterRebate.Name = "chkCostAfterRebate"
        Me.chkCostAfterRebate.UseVisualStyleBackColor = True
        '
        'chkRebate
        '
        resources.ApplyResources(Me.chkRebate, "chkRebate")
        Me.chkRebate.Name = "chkRebate"
        Me.chkRebate.UseVisualStyleBackColor = True
        '
        'chkPublicCost
        '
        resources.ApplyResources(Me.chkPublicCost, "chkPublicCost")
        Me.chkPublicCost.Name = "chkPublicCost"
        Me.chkPublicCost.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'cmbSetOfFields
        '
        Me.cmbSetOfFields.Editable = False
        Me.cmbSetOfFields.FormattingEnabled = False
        Me.cmbSetOfFields.Id = "5bba6687-58c9-4a17-b92e-d4e7dc48082e"
        resources.ApplyResources(Me.cmbSetOfFields, "cmbSetOfFields")
        Me.cmbSetOfFields.Name = "cmbSetOfFields"
        Me.cmbSetOfFields.TextEditorWidth = 356
        Me.cmbSetOfFields.UseVisualThemeForBackground = False
        Me.cmbSetOfFields.UseVisualThemeForForeground = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape2, Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Cursor = System.Windows.Forms.Cursors.Default
        Me.LineShape2.Name = "LineShape1"
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmEnterSetOfField
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEnterSetOfField"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label

    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cmbSetOfFields As Elegant.Ui.ComboBox
    Friend WithEvents chkNegotiation As System.Windows.Forms.CheckBox
    Friend WithEvents chkCostAfterRebate As System.Windows.Forms.CheckBox
    Friend WithEvents chkRebate As System.Windows.Forms.CheckBox
    Friend WithEvents chkPublicCost As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents chkEfficiency As System.Windows.Forms.CheckBox
    Friend WithEvents chkGrossTime As System.Windows.Forms.CheckBox
    Friend WithEvents chkTotalTime As System.Windows.Forms.CheckBox
End Class
End Namespace
