<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmArticleExport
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
    'elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmArticleExport))
        Me.rbSelection = New System.Windows.Forms.RadioButton()
        Me.rbFilteredDB = New System.Windows.Forms.RadioButton()
        Me.rbEntireDB = New System.Windows.Forms.RadioButton()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LabelFunction = New System.Windows.Forms.Label()
        Me.txtRemark = New System.Windows.Forms.TextBox()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineBlue1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbSelection
        '
        resources.ApplyResources(Me.rbSelection, "rbSelection")
        Me.rbSelection.Name = "rbSelection"
        Me.rbSelection.TabStop = True
        Me.rbSelection.UseVisualStyleBackColor = True
        '
        'rbFilteredDB
        '
        resources.ApplyResources(Me.rbFilteredDB, "rbFilteredDB")
        Me.rbFilteredDB.Name = "rbFilteredDB"
        Me.rbFilteredDB.TabStop = True
        Me.rbFilteredDB.UseVisualStyleBackColor = True
        '
        'rbEntireDB
        '
        resources.ApplyResources(Me.rbEntireDB, "rbEntireDB")
        Me.rbEntireDB.Name = "rbEntireDB"
        Me.rbEntireDB.TabStop = True
        Me.rbEntireDB.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        resources.ApplyResources(Me.btnOk, "btnOk")
        Me.btnOk.Name = "btnOk"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.LabelFunction)
        Me.Panel1.Controls.Add(Me.txtRemark)
        Me.Panel1.Controls.Add(Me.rbSelection)
        Me.Panel1.Controls.Add(Me.rbFilteredDB)
        Me.Panel1.Controls.Add(Me.rbEntireDB)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'LabelFunction
        '
        resources.ApplyResources(Me.LabelFunction, "LabelFunction")
        Me.LabelFunction.ForeColor = System.Drawing.Color.SteelBlue
        Me.LabelFunction.Name = "LabelFunction"
        '
        'txtRemark
        '
        Me.txtRemark.BackColor = System.Drawing.SystemColors.Info
        Me.txtRemark.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtRemark.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.txtRemark, "txtRemark")
        Me.txtRemark.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.txtRemark.HideSelection = False
        Me.txtRemark.Name = "txtRemark"
        Me.txtRemark.ReadOnly = True
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1, Me.LineBlue1})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'LineBlue1
        '
        resources.ApplyResources(Me.LineBlue1, "LineBlue1")
        Me.LineBlue1.Name = "LineBlue1"
        '
        'frmArticleExport
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmArticleExport"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents rbSelection As System.Windows.Forms.RadioButton
    Friend WithEvents rbFilteredDB As System.Windows.Forms.RadioButton
    Friend WithEvents rbEntireDB As System.Windows.Forms.RadioButton
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtRemark As System.Windows.Forms.TextBox
    Friend WithEvents LabelFunction As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineBlue1 As Microsoft.VisualBasic.PowerPacks.LineShape
End Class
