<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPasteSpecial
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPasteSpecial))
        Me.rbAll = New System.Windows.Forms.RadioButton()
        Me.rbValues = New System.Windows.Forms.RadioButton()
        Me.rbFormulas = New System.Windows.Forms.RadioButton()
        Me.rbFormats = New System.Windows.Forms.RadioButton()
        Me.rbComments = New System.Windows.Forms.RadioButton()
        Me.rbAllExceptBorders = New System.Windows.Forms.RadioButton()
        Me.rbValuesAndNumberFormats = New System.Windows.Forms.RadioButton()
        Me.rbFormulasAndNumberFormats = New System.Windows.Forms.RadioButton()
        Me.rbColumnWidths = New System.Windows.Forms.RadioButton()
        Me.rbValidation = New System.Windows.Forms.RadioButton()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.chkTranspose = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbAll
        '
        resources.ApplyResources(Me.rbAll, "rbAll")
        Me.rbAll.BackColor = System.Drawing.SystemColors.Window
        Me.rbAll.Checked = True
        Me.rbAll.Name = "rbAll"
        Me.rbAll.TabStop = True
        Me.rbAll.UseVisualStyleBackColor = False
        '
        'rbValues
        '
        resources.ApplyResources(Me.rbValues, "rbValues")
        Me.rbValues.BackColor = System.Drawing.SystemColors.Window
        Me.rbValues.Name = "rbValues"
        Me.rbValues.UseVisualStyleBackColor = False
        '
        'rbFormulas
        '
        resources.ApplyResources(Me.rbFormulas, "rbFormulas")
        Me.rbFormulas.BackColor = System.Drawing.SystemColors.Window
        Me.rbFormulas.Name = "rbFormulas"
        Me.rbFormulas.UseVisualStyleBackColor = False
        '
        'rbFormats
        '
        resources.ApplyResources(Me.rbFormats, "rbFormats")
        Me.rbFormats.BackColor = System.Drawing.SystemColors.Window
        Me.rbFormats.Name = "rbFormats"
        Me.rbFormats.UseVisualStyleBackColor = False
        '
        'rbComments
        '
        resources.ApplyResources(Me.rbComments, "rbComments")
        Me.rbComments.BackColor = System.Drawing.SystemColors.Window
        Me.rbComments.Name = "rbComments"
        Me.rbComments.UseVisualStyleBackColor = False
        '
        'rbAllExceptBorders
        '
        resources.ApplyResources(Me.rbAllExceptBorders, "rbAllExceptBorders")
        Me.rbAllExceptBorders.BackColor = System.Drawing.SystemColors.Window
        Me.rbAllExceptBorders.Name = "rbAllExceptBorders"
        Me.rbAllExceptBorders.UseVisualStyleBackColor = False
        '
        'rbValuesAndNumberFormats
        '
        resources.ApplyResources(Me.rbValuesAndNumberFormats, "rbValuesAndNumberFormats")
        Me.rbValuesAndNumberFormats.BackColor = System.Drawing.SystemColors.Window
        Me.rbValuesAndNumberFormats.Name = "rbValuesAndNumberFormats"
        Me.rbValuesAndNumberFormats.UseVisualStyleBackColor = False
        '
        'rbFormulasAndNumberFormats
        '
        resources.ApplyResources(Me.rbFormulasAndNumberFormats, "rbFormulasAndNumberFormats")
        Me.rbFormulasAndNumberFormats.BackColor = System.Drawing.SystemColors.Window
        Me.rbFormulasAndNumberFormats.Name = "rbFormulasAndNumberFormats"
        Me.rbFormulasAndNumberFormats.UseVisualStyleBackColor = False
        '
        'rbColumnWidths
        '
        resources.ApplyResources(Me.rbColumnWidths, "rbColumnWidths")
        Me.rbColumnWidths.BackColor = System.Drawing.SystemColors.Window
        Me.rbColumnWidths.Name = "rbColumnWidths"
        Me.rbColumnWidths.UseVisualStyleBackColor = False
        '
        'rbValidation
        '
        resources.ApplyResources(Me.rbValidation, "rbValidation")
        Me.rbValidation.BackColor = System.Drawing.SystemColors.Window
        Me.rbValidation.Name = "rbValidation"
        Me.rbValidation.UseVisualStyleBackColor = False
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
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'chkTranspose
        '
        resources.ApplyResources(Me.chkTranspose, "chkTranspose")
        Me.chkTranspose.BackColor = System.Drawing.SystemColors.Window
        Me.chkTranspose.Name = "chkTranspose"
        Me.chkTranspose.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.chkTranspose)
        Me.Panel1.Controls.Add(Me.rbValidation)
        Me.Panel1.Controls.Add(Me.rbColumnWidths)
        Me.Panel1.Controls.Add(Me.rbFormulasAndNumberFormats)
        Me.Panel1.Controls.Add(Me.rbValuesAndNumberFormats)
        Me.Panel1.Controls.Add(Me.rbAllExceptBorders)
        Me.Panel1.Controls.Add(Me.rbComments)
        Me.Panel1.Controls.Add(Me.rbFormats)
        Me.Panel1.Controls.Add(Me.rbFormulas)
        Me.Panel1.Controls.Add(Me.rbAll)
        Me.Panel1.Controls.Add(Me.rbValues)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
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
        Me.LineShape2.Name = "LineShape2"
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'frmPasteSpecial
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPasteSpecial"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rbAll As System.Windows.Forms.RadioButton
    Friend WithEvents rbValues As System.Windows.Forms.RadioButton
    Friend WithEvents rbFormulas As System.Windows.Forms.RadioButton
    Friend WithEvents rbFormats As System.Windows.Forms.RadioButton
    Friend WithEvents rbComments As System.Windows.Forms.RadioButton
    Friend WithEvents rbAllExceptBorders As System.Windows.Forms.RadioButton
    Friend WithEvents rbValuesAndNumberFormats As System.Windows.Forms.RadioButton
    Friend WithEvents rbFormulasAndNumberFormats As System.Windows.Forms.RadioButton
    Friend WithEvents rbColumnWidths As System.Windows.Forms.RadioButton
    Friend WithEvents rbValidation As System.Windows.Forms.RadioButton
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents chkTranspose As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Label2 As Label
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
End Class
