Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdateRowsQuestions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUpdateRowsQuestions))
        Me.lblText = New Elegant.Ui.Label()
        Me.lblDescription = New Elegant.Ui.Label()
        Me.lblReference = New Elegant.Ui.Label()
        Me.lblFamily = New Elegant.Ui.Label()
        Me.lblManufacturer = New Elegant.Ui.Label()
        Me.lblUserField = New Elegant.Ui.Label()
        Me.lblQuestion = New Elegant.Ui.Label()
        Me.lblRow = New Elegant.Ui.Label()
        Me.lblDescription1 = New Elegant.Ui.Label()
        Me.lblRow1 = New Elegant.Ui.Label()
        Me.lblReference1 = New Elegant.Ui.Label()
        Me.lblFamily1 = New Elegant.Ui.Label()
        Me.lblManufacturer1 = New Elegant.Ui.Label()
        Me.lblUserField1 = New Elegant.Ui.Label()
        Me.lblItem = New Elegant.Ui.Label()
        Me.lblItem1 = New Elegant.Ui.Label()
        Me.btnContinue = New System.Windows.Forms.Button()
        Me.btnContinueAlways = New System.Windows.Forms.Button()
        Me.btnNo = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LblReplace = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.btnRemoveRef = New System.Windows.Forms.Button()
        Me.btnRemoveRefAlways = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblText
        '
        resources.ApplyResources(Me.lblText, "lblText")
        Me.lblText.Name = "lblText"
        '
        'lblDescription
        '
        resources.ApplyResources(Me.lblDescription, "lblDescription")
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblReference
        '
        resources.ApplyResources(Me.lblReference, "lblReference")
        Me.lblReference.Name = "lblReference"
        Me.lblReference.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblFamily
        '
        resources.ApplyResources(Me.lblFamily, "lblFamily")
        Me.lblFamily.Name = "lblFamily"
        Me.lblFamily.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblManufacturer
        '
        resources.ApplyResources(Me.lblManufacturer, "lblManufacturer")
        Me.lblManufacturer.Name = "lblManufacturer"
        Me.lblManufacturer.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblUserField
        '
        resources.ApplyResources(Me.lblUserField, "lblUserField")
        Me.lblUserField.Name = "lblUserField"
        Me.lblUserField.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblQuestion
        '
        resources.ApplyResources(Me.lblQuestion, "lblQuestion")
        Me.lblQuestion.Name = "lblQuestion"
        '
        'lblRow
        '
        resources.ApplyResources(Me.lblRow, "lblRow")
        Me.lblRow.Name = "lblRow"
        Me.lblRow.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDescription1
        '
        resources.ApplyResources(Me.lblDescription1, "lblDescription1")
        Me.lblDescription1.ForeColor = System.Drawing.Color.DodgerBlue
        Me.lblDescription1.Name = "lblDescription1"
        Me.lblDescription1.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDescription1.UseVisualThemeForForeground = False
        '
        'lblRow1
        '
        resources.ApplyResources(Me.lblRow1, "lblRow1")
        Me.lblRow1.ForeColor = System.Drawing.Color.DodgerBlue
        Me.lblRow1.Name = "lblRow1"
        Me.lblRow1.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRow1.UseVisualThemeForForeground = False
        '
        'lblReference1
        '
        resources.ApplyResources(Me.lblReference1, "lblReference1")
        Me.lblReference1.ForeColor = System.Drawing.Color.DodgerBlue
        Me.lblReference1.Name = "lblReference1"
        Me.lblReference1.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblReference1.UseVisualThemeForForeground = False
        '
        'lblFamily1
        '
        resources.ApplyResources(Me.lblFamily1, "lblFamily1")
        Me.lblFamily1.ForeColor = System.Drawing.Color.DodgerBlue
        Me.lblFamily1.Name = "lblFamily1"
        Me.lblFamily1.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFamily1.UseVisualThemeForForeground = False
        '
        'lblManufacturer1
        '
        resources.ApplyResources(Me.lblManufacturer1, "lblManufacturer1")
        Me.lblManufacturer1.ForeColor = System.Drawing.Color.DodgerBlue
        Me.lblManufacturer1.Name = "lblManufacturer1"
        Me.lblManufacturer1.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblManufacturer1.UseVisualThemeForForeground = False
        '
        'lblUserField1
        '
        resources.ApplyResources(Me.lblUserField1, "lblUserField1")
        Me.lblUserField1.ForeColor = System.Drawing.Color.DodgerBlue
        Me.lblUserField1.Name = "lblUserField1"
        Me.lblUserField1.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblUserField1.UseVisualThemeForForeground = False
        '
        'lblItem
        '
        resources.ApplyResources(Me.lblItem, "lblItem")
        Me.lblItem.Name = "lblItem"
        Me.lblItem.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblItem1
        '
        resources.ApplyResources(Me.lblItem1, "lblItem1")
        Me.lblItem1.ForeColor = System.Drawing.Color.DodgerBlue
        Me.lblItem1.Name = "lblItem1"
        Me.lblItem1.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblItem1.UseVisualThemeForForeground = False
        '
        'btnContinue
        '
        resources.ApplyResources(Me.btnContinue, "btnContinue")
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.UseVisualStyleBackColor = True
        '
        'btnContinueAlways
        '
        resources.ApplyResources(Me.btnContinueAlways, "btnContinueAlways")
        Me.btnContinueAlways.Name = "btnContinueAlways"
        Me.btnContinueAlways.UseVisualStyleBackColor = True
        '
        'btnNo
        '
        resources.ApplyResources(Me.btnNo, "btnNo")
        Me.btnNo.Name = "btnNo"
        Me.btnNo.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.LblReplace)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.lblText)
        Me.Panel1.Controls.Add(Me.lblItem)
        Me.Panel1.Controls.Add(Me.lblDescription)
        Me.Panel1.Controls.Add(Me.lblDescription1)
        Me.Panel1.Controls.Add(Me.lblItem1)
        Me.Panel1.Controls.Add(Me.lblRow)
        Me.Panel1.Controls.Add(Me.lblRow1)
        Me.Panel1.Controls.Add(Me.lblReference)
        Me.Panel1.Controls.Add(Me.lblReference1)
        Me.Panel1.Controls.Add(Me.lblQuestion)
        Me.Panel1.Controls.Add(Me.lblFamily)
        Me.Panel1.Controls.Add(Me.lblUserField1)
        Me.Panel1.Controls.Add(Me.lblFamily1)
        Me.Panel1.Controls.Add(Me.lblUserField)
        Me.Panel1.Controls.Add(Me.lblManufacturer)
        Me.Panel1.Controls.Add(Me.lblManufacturer1)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        Me.Panel1.Name = "Panel1"
        '
        'LblReplace
        '
        resources.ApplyResources(Me.LblReplace, "LblReplace")
        Me.LblReplace.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblReplace.Name = "LblReplace"
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape3})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape3
        '
        resources.ApplyResources(Me.LineShape3, "LineShape3")
        Me.LineShape3.Name = "LineShape3"
        '
        'btnRemoveRef
        '
        resources.ApplyResources(Me.btnRemoveRef, "btnRemoveRef")
        Me.btnRemoveRef.Name = "btnRemoveRef"
        Me.btnRemoveRef.UseVisualStyleBackColor = True
        '
        'btnRemoveRefAlways
        '
        resources.ApplyResources(Me.btnRemoveRefAlways, "btnRemoveRefAlways")
        Me.btnRemoveRefAlways.Name = "btnRemoveRefAlways"
        Me.btnRemoveRefAlways.UseVisualStyleBackColor = True
        '
        'frmUpdateRowsQuestions
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnRemoveRefAlways)
        Me.Controls.Add(Me.btnRemoveRef)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnNo)
        Me.Controls.Add(Me.btnContinueAlways)
        Me.Controls.Add(Me.btnContinue)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUpdateRowsQuestions"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblText As Elegant.Ui.Label
    Friend WithEvents lblUserField As Elegant.Ui.Label
    Friend WithEvents lblManufacturer As Elegant.Ui.Label
    Friend WithEvents lblFamily As Elegant.Ui.Label
    Friend WithEvents lblReference As Elegant.Ui.Label
    Friend WithEvents lblDescription As Elegant.Ui.Label
    Friend WithEvents lblQuestion As Elegant.Ui.Label
    Friend WithEvents lblUserField1 As Elegant.Ui.Label
    Friend WithEvents lblManufacturer1 As Elegant.Ui.Label
    Friend WithEvents lblFamily1 As Elegant.Ui.Label
    Friend WithEvents lblReference1 As Elegant.Ui.Label
    Friend WithEvents lblRow1 As Elegant.Ui.Label
    Friend WithEvents lblRow As Elegant.Ui.Label
    Friend WithEvents lblDescription1 As Elegant.Ui.Label
    Friend WithEvents lblItem1 As Elegant.Ui.Label
    Friend WithEvents lblItem As Elegant.Ui.Label
    Friend WithEvents btnContinue As System.Windows.Forms.Button
    Friend WithEvents btnContinueAlways As System.Windows.Forms.Button
    Friend WithEvents btnNo As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btnRemoveRef As System.Windows.Forms.Button
    Friend WithEvents btnRemoveRefAlways As System.Windows.Forms.Button
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LblReplace As System.Windows.Forms.Label
End Class
End Namespace
