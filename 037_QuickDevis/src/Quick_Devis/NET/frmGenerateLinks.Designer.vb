Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGenerateLinks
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGenerateLinks))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtContains4 = New Elegant.Ui.TextBox()
        Me.txtContains3 = New Elegant.Ui.TextBox()
        Me.txtContains2 = New Elegant.Ui.TextBox()
        Me.txtContains1 = New Elegant.Ui.TextBox()
        Me.lblText = New System.Windows.Forms.Label()
        Me.cmbMatch4 = New Elegant.Ui.ComboBox()
        Me.cmbMatch3 = New Elegant.Ui.ComboBox()
        Me.cmbMatch2 = New Elegant.Ui.ComboBox()
        Me.cmbMatch1 = New Elegant.Ui.ComboBox()
        Me.cmbBreakdownField4 = New Elegant.Ui.ComboBox()
        Me.cmbBreakdownField3 = New Elegant.Ui.ComboBox()
        Me.cmbBreakdownField2 = New Elegant.Ui.ComboBox()
        Me.cmbBreakdownField1 = New Elegant.Ui.ComboBox()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.chkUseComment = New System.Windows.Forms.CheckBox()
        Me.chkUseChapter = New System.Windows.Forms.CheckBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.rbFirstCellOnly = New System.Windows.Forms.RadioButton()
        Me.rbAllCells = New System.Windows.Forms.RadioButton()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.BtnOptions = New System.Windows.Forms.Button()
        Me.txtRangeTreeView = New System.Windows.Forms.TextBox()
        Me.btnRange = New System.Windows.Forms.Button()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtStartsWith = New System.Windows.Forms.TextBox()
        Me.lblWhenTheTask = New System.Windows.Forms.Label()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.txtContains4)
        Me.Panel1.Controls.Add(Me.txtContains3)
        Me.Panel1.Controls.Add(Me.txtContains2)
        Me.Panel1.Controls.Add(Me.txtContains1)
        Me.Panel1.Controls.Add(Me.lblText)
        Me.Panel1.Controls.Add(Me.cmbMatch4)
        Me.Panel1.Controls.Add(Me.cmbMatch3)
        Me.Panel1.Controls.Add(Me.cmbMatch2)
        Me.Panel1.Controls.Add(Me.cmbMatch1)
        Me.Panel1.Controls.Add(Me.cmbBreakdownField4)
        Me.Panel1.Controls.Add(Me.cmbBreakdownField3)
        Me.Panel1.Controls.Add(Me.cmbBreakdownField2)
        Me.Panel1.Controls.Add(Me.cmbBreakdownField1)
        Me.Panel1.Controls.Add(Me.btnInfo)
        Me.Panel1.Controls.Add(Me.CheckBox4)
        Me.Panel1.Controls.Add(Me.CheckBox3)
        Me.Panel1.Controls.Add(Me.CheckBox2)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.CheckBox1)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'txtContains4
        '
        Me.txtContains4.Id = "25bd7e9f-ec14-4225-904e-3b313edcd4c1"
        resources.ApplyResources(Me.txtContains4, "txtContains4")
        Me.txtContains4.Name = "txtContains4"
        Me.txtContains4.TextEditorWidth = 204
        '
        'txtContains3
        '
        Me.txtContains3.Id = "1aaae9dc-f70b-4434-91f5-efd805f12a8b"
        resources.ApplyResources(Me.txtContains3, "txtContains3")
        Me.txtContains3.Name = "txtContains3"
        Me.txtContains3.TextEditorWidth = 204
        '
        'txtContains2
        '
        Me.txtContains2.Id = "2c2c6d49-892a-4122-9e64-b5370e4cf198"
        resources.ApplyResources(Me.txtContains2, "txtContains2")
        Me.txtContains2.Name = "txtContains2"
        Me.txtContains2.TextEditorWidth = 204
        '
        'txtContains1
        '
        Me.txtContains1.Id = "ea686287-1b8e-415c-bcf8-b33423d8c6a9"
        resources.ApplyResources(Me.txtContains1, "txtContains1")
        Me.txtContains1.Name = "txtContains1"
        Me.txtContains1.TextEditorWidth = 204
        '
        'lblText
        '
        resources.ApplyResources(Me.lblText, "lblText")
        Me.lblText.BackColor = System.Drawing.SystemColors.Info
        Me.lblText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText.Name = "lblText"
        '
        'cmbMatch4
        '
        Me.cmbMatch4.Editable = False
        Me.cmbMatch4.FormattingEnabled = False
        Me.cmbMatch4.Id = "fae38710-ab22-4007-8fbd-e8fa415e76ec"
        resources.ApplyResources(Me.cmbMatch4, "cmbMatch4")
        Me.cmbMatch4.Name = "cmbMatch4"
        Me.cmbMatch4.TextEditorWidth = 60
        Me.cmbMatch4.UseVisualThemeForBackground = False
        Me.cmbMatch4.UseVisualThemeForForeground = False
        '
        'cmbMatch3
        '
        Me.cmbMatch3.Editable = False
        Me.cmbMatch3.FormattingEnabled = False
        Me.cmbMatch3.Id = "ce8809e2-e410-415e-9af6-5310eca1c946"
        resources.ApplyResources(Me.cmbMatch3, "cmbMatch3")
        Me.cmbMatch3.Name = "cmbMatch3"
        Me.cmbMatch3.TextEditorWidth = 60
        Me.cmbMatch3.UseVisualThemeForBackground = False
        Me.cmbMatch3.UseVisualThemeForForeground = False
        '
        'cmbMatch2
        '
        Me.cmbMatch2.Editable = False
        Me.cmbMatch2.FormattingEnabled = False
        Me.cmbMatch2.Id = "080372e3-cf72-4799-a5e1-a63a30bc5f36"
        resources.ApplyResources(Me.cmbMatch2, "cmbMatch2")
        Me.cmbMatch2.Name = "cmbMatch2"
        Me.cmbMatch2.TextEditorWidth = 60
        Me.cmbMatch2.UseVisualThemeForBackground = False
        Me.cmbMatch2.UseVisualThemeForForeground = False
        '
        'cmbMatch1
        '
        Me.cmbMatch1.Editable = False
        Me.cmbMatch1.FormattingEnabled = False
        Me.cmbMatch1.Id = "0bc8c2ae-30f4-4db5-9197-0c81547e1250"
        resources.ApplyResources(Me.cmbMatch1, "cmbMatch1")
        Me.cmbMatch1.Name = "cmbMatch1"
        Me.cmbMatch1.TextEditorWidth = 60
        Me.cmbMatch1.UseVisualThemeForBackground = False
        Me.cmbMatch1.UseVisualThemeForForeground = False
        '
        'cmbBreakdownField4
        '
        Me.cmbBreakdownField4.Editable = False
        Me.cmbBreakdownField4.FormattingEnabled = False
        Me.cmbBreakdownField4.Id = "10888e7e-ac4f-4e34-87ee-31747b468016"
        resources.ApplyResources(Me.cmbBreakdownField4, "cmbBreakdownField4")
        Me.cmbBreakdownField4.Name = "cmbBreakdownField4"
        Me.cmbBreakdownField4.TextEditorWidth = 170
        Me.cmbBreakdownField4.UseVisualThemeForBackground = False
        Me.cmbBreakdownField4.UseVisualThemeForForeground = False
        '
        'cmbBreakdownField3
        '
        Me.cmbBreakdownField3.Editable = False
        Me.cmbBreakdownField3.FormattingEnabled = False
        Me.cmbBreakdownField3.Id = "4fa75074-6cec-4372-972e-991054ecf9fe"
        resources.ApplyResources(Me.cmbBreakdownField3, "cmbBreakdownField3")
        Me.cmbBreakdownField3.Name = "cmbBreakdownField3"
        Me.cmbBreakdownField3.TextEditorWidth = 170
        Me.cmbBreakdownField3.UseVisualThemeForBackground = False
        Me.cmbBreakdownField3.UseVisualThemeForForeground = False
        '
        'cmbBreakdownField2
        '
        Me.cmbBreakdownField2.Editable = False
        Me.cmbBreakdownField2.FormattingEnabled = False
        Me.cmbBreakdownField2.Id = "b3b362f9-e8a5-49f3-a378-93a35a9a9d3c"
        resources.ApplyResources(Me.cmbBreakdownField2, "cmbBreakdownField2")
        Me.cmbBreakdownField2.Name = "cmbBreakdownField2"
        Me.cmbBreakdownField2.TextEditorWidth = 170
        Me.cmbBreakdownField2.UseVisualThemeForBackground = False
        Me.cmbBreakdownField2.UseVisualThemeForForeground = False
        '
        'cmbBreakdownField1
        '
        Me.cmbBreakdownField1.Editable = False
        Me.cmbBreakdownField1.FormattingEnabled = False
        Me.cmbBreakdownField1.Id = "e723d233-0e83-4241-8a71-99e74f864441"
        resources.ApplyResources(Me.cmbBreakdownField1, "cmbBreakdownField1")
        Me.cmbBreakdownField1.Name = "cmbBreakdownField1"
        Me.cmbBreakdownField1.TextEditorWidth = 170
        Me.cmbBreakdownField1.UseVisualThemeForBackground = False
        Me.cmbBreakdownField1.UseVisualThemeForForeground = False
        '
        'btnInfo
        '
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo.FlatStyle = Elegant.Ui.FlatStyle.Popup
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "1ee6b0fa-2d19-4eb7-a656-79c829b429d4"
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForBackground = False
        Me.btnInfo.UseVisualThemeForForeground = False
        '
        'CheckBox4
        '
        resources.ApplyResources(Me.CheckBox4, "CheckBox4")
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        resources.ApplyResources(Me.CheckBox3, "CheckBox3")
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        resources.ApplyResources(Me.CheckBox2, "CheckBox2")
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'CheckBox1
        '
        resources.ApplyResources(Me.CheckBox1, "CheckBox1")
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label6.Name = "Label6"
        '
        'Label3
        '
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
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
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.chkUseComment)
        Me.Panel4.Controls.Add(Me.chkUseChapter)
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Name = "Panel4"
        '
        'chkUseComment
        '
        resources.ApplyResources(Me.chkUseComment, "chkUseComment")
        Me.chkUseComment.Name = "chkUseComment"
        Me.chkUseComment.UseVisualStyleBackColor = True
        '
        'chkUseChapter
        '
        resources.ApplyResources(Me.chkUseChapter, "chkUseChapter")
        Me.chkUseChapter.Name = "chkUseChapter"
        Me.chkUseChapter.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.rbFirstCellOnly)
        Me.Panel3.Controls.Add(Me.rbAllCells)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'rbFirstCellOnly
        '
        resources.ApplyResources(Me.rbFirstCellOnly, "rbFirstCellOnly")
        Me.rbFirstCellOnly.Checked = True
        Me.rbFirstCellOnly.Name = "rbFirstCellOnly"
        Me.rbFirstCellOnly.TabStop = True
        Me.rbFirstCellOnly.UseVisualStyleBackColor = True
        '
        'rbAllCells
        '
        resources.ApplyResources(Me.rbAllCells, "rbAllCells")
        Me.rbAllCells.Name = "rbAllCells"
        Me.rbAllCells.UseVisualStyleBackColor = True
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label5.Name = "Label5"
        '
        'BtnOptions
        '
        Me.BtnOptions.Image = My.Resources.Resources.fleche_droite_16
        resources.ApplyResources(Me.BtnOptions, "BtnOptions")
        Me.BtnOptions.Name = "BtnOptions"
        Me.BtnOptions.UseVisualStyleBackColor = True
        '
        'txtRangeTreeView
        '
        resources.ApplyResources(Me.txtRangeTreeView, "txtRangeTreeView")
        Me.txtRangeTreeView.Name = "txtRangeTreeView"
        '
        'btnRange
        '
        resources.ApplyResources(Me.btnRange, "btnRange")
        Me.btnRange.Name = "btnRange"
        Me.btnRange.UseVisualStyleBackColor = True
        '
        'LineShape3
        '
        resources.ApplyResources(Me.LineShape3, "LineShape3")
        Me.LineShape3.Name = "LineShape3"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.txtStartsWith)
        Me.Panel2.Controls.Add(Me.lblWhenTheTask)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Controls.Add(Me.Panel4)
        Me.Panel2.Controls.Add(Me.ShapeContainer2)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'txtStartsWith
        '
        resources.ApplyResources(Me.txtStartsWith, "txtStartsWith")
        Me.txtStartsWith.Name = "txtStartsWith"
        '
        'lblWhenTheTask
        '
        resources.ApplyResources(Me.lblWhenTheTask, "lblWhenTheTask")
        Me.lblWhenTheTask.Name = "lblWhenTheTask"
        '
        'ShapeContainer2
        '
        resources.ApplyResources(Me.ShapeContainer2, "ShapeContainer2")
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape3})
        Me.ShapeContainer2.TabStop = False
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Controls.Add(Me.btnRange)
        Me.Panel5.Controls.Add(Me.BtnOptions)
        Me.Panel5.Controls.Add(Me.txtRangeTreeView)
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.Name = "Panel5"
        '
        'frmGenerateLinks
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGenerateLinks"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents txtRangeTreeView As TextBox
    Friend WithEvents btnRange As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents ShapeContainer1 As PowerPacks.ShapeContainer
    Friend WithEvents LineShape2 As PowerPacks.LineShape
    Friend WithEvents LineShape1 As PowerPacks.LineShape
    Friend WithEvents CheckBox4 As CheckBox
    Friend WithEvents CheckBox3 As CheckBox
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents Label7 As Label
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents lblText As Label
    Friend WithEvents btnInfo As Elegant.Ui.Button
    Friend WithEvents cmbBreakdownField4 As Elegant.Ui.ComboBox
    Friend WithEvents cmbBreakdownField3 As Elegant.Ui.ComboBox
    Friend WithEvents cmbBreakdownField2 As Elegant.Ui.ComboBox
    Friend WithEvents cmbBreakdownField1 As Elegant.Ui.ComboBox
    Friend WithEvents rbFirstCellOnly As RadioButton
    Friend WithEvents Label5 As Label
    Friend WithEvents BtnOptions As Button
    Friend WithEvents Panel4 As Panel
    Friend WithEvents chkUseComment As CheckBox
    Friend WithEvents chkUseChapter As CheckBox
    Friend WithEvents Panel3 As Panel
    Friend WithEvents rbAllCells As RadioButton
    Friend WithEvents LineShape3 As PowerPacks.LineShape
    Friend WithEvents Panel2 As Panel
    Friend WithEvents ShapeContainer2 As PowerPacks.ShapeContainer
    Friend WithEvents Panel5 As Panel
    Friend WithEvents cmbMatch1 As Elegant.Ui.ComboBox
    Friend WithEvents lblWhenTheTask As Label
    Friend WithEvents cmbMatch4 As Elegant.Ui.ComboBox
    Friend WithEvents cmbMatch3 As Elegant.Ui.ComboBox
    Friend WithEvents cmbMatch2 As Elegant.Ui.ComboBox
    Friend WithEvents txtContains4 As Elegant.Ui.TextBox
    Friend WithEvents txtContains3 As Elegant.Ui.TextBox
    Friend WithEvents txtContains2 As Elegant.Ui.TextBox
    Friend WithEvents txtContains1 As Elegant.Ui.TextBox
    Friend WithEvents txtStartsWith As TextBox
End Class
End Namespace
