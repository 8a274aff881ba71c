Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCtrlK
    Inherits MelneRia.WebForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCtrlK))
        Me.lstUpdate = New System.Windows.Forms.CheckedListBox()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblText2 = New System.Windows.Forms.Label()
        Me.btnSelectAll = New System.Windows.Forms.Button()
        Me.btnSelectNone = New System.Windows.Forms.Button()
        Me.btnInfo2 = New Elegant.Ui.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.chkMDescription = New System.Windows.Forms.CheckBox()
        Me.chkMUserField = New System.Windows.Forms.CheckBox()
        Me.chkMFamily = New System.Windows.Forms.CheckBox()
        Me.chkMReference = New System.Windows.Forms.CheckBox()
        Me.chkMManufacturer = New System.Windows.Forms.CheckBox()
        Me.ChkAllCriteriaSame = New Elegant.Ui.CheckBox()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.lblText1 = New System.Windows.Forms.Label()
        Me.btnInfo1 = New Elegant.Ui.Button()
        Me.LblUpdate = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstUpdate
        '
        Me.lstUpdate.CheckOnClick = True
        Me.lstUpdate.FormattingEnabled = True
        resources.ApplyResources(Me.lstUpdate, "lstUpdate")
        Me.lstUpdate.Name = "lstUpdate"
        '
        'btnUpdate
        '
        resources.ApplyResources(Me.btnUpdate, "btnUpdate")
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lblText2)
        Me.Panel1.Controls.Add(Me.btnSelectAll)
        Me.Panel1.Controls.Add(Me.btnSelectNone)
        Me.Panel1.Controls.Add(Me.btnInfo2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.lstUpdate)
        Me.Panel1.Controls.Add(Me.ChkAllCriteriaSame)
        Me.Panel1.Controls.Add(Me.ShapeContainer2)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'lblText2
        '
        resources.ApplyResources(Me.lblText2, "lblText2")
        Me.lblText2.BackColor = System.Drawing.SystemColors.Info
        Me.lblText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText2.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText2.Name = "lblText2"
        '
        'btnSelectAll
        '
        resources.ApplyResources(Me.btnSelectAll, "btnSelectAll")
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.UseVisualStyleBackColor = True
        '
        'btnSelectNone
        '
        resources.ApplyResources(Me.btnSelectNone, "btnSelectNone")
        Me.btnSelectNone.Name = "btnSelectNone"
        Me.btnSelectNone.UseVisualStyleBackColor = True
        '
        'btnInfo2
        '
        resources.ApplyResources(Me.btnInfo2, "btnInfo2")
        Me.btnInfo2.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo2.FlatStyle = Elegant.Ui.FlatStyle.System
        Me.btnInfo2.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo2.Id = "0148747d-f685-43ea-be30-957340832ca0"
        Me.btnInfo2.Name = "btnInfo2"
        Me.btnInfo2.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo2.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo2.UseVisualThemeForBackground = False
        Me.btnInfo2.UseVisualThemeForForeground = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.BackColor = System.Drawing.SystemColors.Window
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.chkMDescription)
        Me.Panel2.Controls.Add(Me.chkMUserField)
        Me.Panel2.Controls.Add(Me.chkMFamily)
        Me.Panel2.Controls.Add(Me.chkMReference)
        Me.Panel2.Controls.Add(Me.chkMManufacturer)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'chkMDescription
        '
        resources.ApplyResources(Me.chkMDescription, "chkMDescription")
        Me.chkMDescription.Name = "chkMDescription"
        Me.chkMDescription.UseVisualStyleBackColor = True
        '
        'chkMUserField
        '
        resources.ApplyResources(Me.chkMUserField, "chkMUserField")
        Me.chkMUserField.Name = "chkMUserField"
        Me.chkMUserField.UseVisualStyleBackColor = True
        '
        'chkMFamily
        '
        resources.ApplyResources(Me.chkMFamily, "chkMFamily")
        Me.chkMFamily.Name = "chkMFamily"
        Me.chkMFamily.UseVisualStyleBackColor = True
        '
        'chkMReference
        '
        resources.ApplyResources(Me.chkMReference, "chkMReference")
        Me.chkMReference.Name = "chkMReference"
        Me.chkMReference.UseVisualStyleBackColor = True
        '
        'chkMManufacturer
        '
        resources.ApplyResources(Me.chkMManufacturer, "chkMManufacturer")
        Me.chkMManufacturer.Name = "chkMManufacturer"
        Me.chkMManufacturer.UseVisualStyleBackColor = True
        '
        'ChkAllCriteriaSame
        '
        Me.ChkAllCriteriaSame.BackColor = System.Drawing.SystemColors.Window
        Me.ChkAllCriteriaSame.Id = "84801794-755d-4a3b-9beb-a733dad34fbd"
        resources.ApplyResources(Me.ChkAllCriteriaSame, "ChkAllCriteriaSame")
        Me.ChkAllCriteriaSame.Name = "ChkAllCriteriaSame"
        Me.ChkAllCriteriaSame.UseVisualThemeForBackground = False
        Me.ChkAllCriteriaSame.UseVisualThemeForForeground = False
        '
        'ShapeContainer2
        '
        resources.ApplyResources(Me.ShapeContainer2, "ShapeContainer2")
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1, Me.LineShape3})
        Me.ShapeContainer2.TabStop = False
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'LineShape3
        '
        resources.ApplyResources(Me.LineShape3, "LineShape3")
        Me.LineShape3.Name = "LineShape3"
        '
        'lblText1
        '
        resources.ApplyResources(Me.lblText1, "lblText1")
        Me.lblText1.BackColor = System.Drawing.SystemColors.Info
        Me.lblText1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText1.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText1.Name = "lblText1"
        '
        'btnInfo1
        '
        resources.ApplyResources(Me.btnInfo1, "btnInfo1")
        Me.btnInfo1.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo1.FlatStyle = Elegant.Ui.FlatStyle.System
        Me.btnInfo1.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo1.Id = "e014c412-41f9-423f-87ec-4cc1cf0f744a"
        Me.btnInfo1.Name = "btnInfo1"
        Me.btnInfo1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo1.UseVisualThemeForBackground = False
        Me.btnInfo1.UseVisualThemeForForeground = False
        '
        'LblUpdate
        '
        resources.ApplyResources(Me.LblUpdate, "LblUpdate")
        Me.LblUpdate.BackColor = System.Drawing.SystemColors.Window
        Me.LblUpdate.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblUpdate.Name = "LblUpdate"
        '
        'frmCtrlK
        '
        Me.AcceptButton = Me.btnUpdate
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.lblText1)
        Me.Controls.Add(Me.btnInfo1)
        Me.Controls.Add(Me.LblUpdate)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCtrlK"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lstUpdate As System.Windows.Forms.CheckedListBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LblUpdate As System.Windows.Forms.Label
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents chkMDescription As System.Windows.Forms.CheckBox
    Friend WithEvents chkMUserField As System.Windows.Forms.CheckBox
    Friend WithEvents chkMFamily As System.Windows.Forms.CheckBox
    Friend WithEvents chkMReference As System.Windows.Forms.CheckBox
    Friend WithEvents chkMManufacturer As System.Windows.Forms.CheckBox
    Friend WithEvents ChkAllCriteriaSame As Elegant.Ui.CheckBox
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents btnInfo2 As Elegant.Ui.Button
    Friend WithEvents lblText1 As System.Windows.Forms.Label
    Friend WithEvents btnInfo1 As Elegant.Ui.Button
    Friend WithEvents lblText2 As Label
    Friend WithEvents btnSelectAll As Button
    Friend WithEvents btnSelectNone As Button
End Class
End Namespace
