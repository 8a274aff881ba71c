Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetDetails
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetDetails))
        Me.lblDepth = New System.Windows.Forms.Label()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.lblApplyTo = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbLevel = New Elegant.Ui.ComboBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rbWholeEstimate = New System.Windows.Forms.RadioButton()
        Me.rbEntireMinute = New System.Windows.Forms.RadioButton()
        Me.chkBase = New System.Windows.Forms.CheckBox()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDepth
        '
        resources.ApplyResources(Me.lblDepth, "lblDepth")
        Me.lblDepth.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblDepth.Name = "lblDepth"
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Cursor = System.Windows.Forms.Cursors.Default
        Me.LineShape2.Name = "LineShape1"
        '
        'lblApplyTo
        '
        resources.ApplyResources(Me.lblApplyTo, "lblApplyTo")
        Me.lblApplyTo.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblApplyTo.Name = "lblApplyTo"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'cmbLevel
        '
        Me.cmbLevel.AutoCompleteCustomSource.AddRange(New String() {"", "Niveau 1", "Niveau 2", "Niveau 3", "Niveau 4", "Niveau 5", "Niveau 6", "Niveau 7", "Niveau 8", "Tout déplié"})
        Me.cmbLevel.BackColor = System.Drawing.SystemColors.Window
        Me.cmbLevel.BannerTextColor = System.Drawing.SystemColors.WindowText
        Me.cmbLevel.Editable = False
        Me.cmbLevel.FormattingEnabled = False
        Me.cmbLevel.Id = "6f55cc59-9e6d-41a2-b6e7-abb158957b94"
        resources.ApplyResources(Me.cmbLevel, "cmbLevel")
        Me.cmbLevel.Name = "cmbLevel"
        Me.cmbLevel.TextEditorWidth = 135
        Me.cmbLevel.UseVisualThemeForBackground = False
        Me.cmbLevel.UseVisualThemeForForeground = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.rbWholeEstimate)
        Me.Panel1.Controls.Add(Me.rbEntireMinute)
        Me.Panel1.Controls.Add(Me.chkBase)
        Me.Panel1.Controls.Add(Me.lblDepth)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.lblApplyTo)
        Me.Panel1.Controls.Add(Me.cmbLevel)
        Me.Panel1.Controls.Add(Me.ShapeContainer2)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Name = "Label2"
        '
        'rbWholeEstimate
        '
        resources.ApplyResources(Me.rbWholeEstimate, "rbWholeEstimate")
        Me.rbWholeEstimate.Name = "rbWholeEstimate"
        Me.rbWholeEstimate.TabStop = True
        Me.rbWholeEstimate.UseVisualStyleBackColor = True
        '
        'rbEntireMinute
        '
        resources.ApplyResources(Me.rbEntireMinute, "rbEntireMinute")
        Me.rbEntireMinute.Name = "rbEntireMinute"
        Me.rbEntireMinute.TabStop = True
        Me.rbEntireMinute.UseVisualStyleBackColor = True
        '
        'chkBase
        '
        resources.ApplyResources(Me.chkBase, "chkBase")
        Me.chkBase.Name = "chkBase"
        Me.chkBase.UseVisualStyleBackColor = True
        '
        'ShapeContainer2
        '
        resources.ApplyResources(Me.ShapeContainer2, "ShapeContainer2")
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape3, Me.LineShape2, Me.LineShape1})
        Me.ShapeContainer2.TabStop = False
        '
        'LineShape3
        '
        resources.ApplyResources(Me.LineShape3, "LineShape3")
        Me.LineShape3.Cursor = System.Windows.Forms.Cursors.Default
        Me.LineShape3.Name = "LineShape3"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnApply
        '
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.btnApply.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnApply.Name = "btnApply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'frmSetDetails
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetDetails"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblDepth As Label
    Friend WithEvents LineShape1 As PowerPacks.LineShape
    Friend WithEvents lblApplyTo As Label
    Friend WithEvents LineShape2 As PowerPacks.LineShape
    Friend WithEvents Label1 As Label
    Friend WithEvents cmbLevel As Elegant.Ui.ComboBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnApply As Button
    Friend WithEvents ShapeContainer2 As PowerPacks.ShapeContainer
    Friend WithEvents chkBase As CheckBox
    Friend WithEvents rbWholeEstimate As RadioButton
    Friend WithEvents rbEntireMinute As RadioButton
    Friend WithEvents LineShape3 As PowerPacks.LineShape
    Friend WithEvents Label2 As Label
End Class
End Namespace
