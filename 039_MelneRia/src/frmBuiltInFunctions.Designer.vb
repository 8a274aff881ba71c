<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBuiltInFunctions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBuiltInFunctions))
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LabelFunction = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.ComboBox5 = New Elegant.Ui.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ComboBoxSelect = New Elegant.Ui.ComboBox()
        Me.LabelSettings = New System.Windows.Forms.Label()
        Me.LabelMessage = New System.Windows.Forms.Label()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.LabelButton = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape5 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineBlue5 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineBlue3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineBlue2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineBlue1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ComboBox7 = New Elegant.Ui.ComboBox()
        Me.ComboBox6 = New Elegant.Ui.ComboBox()
        Me.PnlModeCalcul = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape6 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape7 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.PnlEraseValue = New System.Windows.Forms.Panel()
        Me.CheckBox9 = New System.Windows.Forms.CheckBox()
        Me.CheckBox8 = New System.Windows.Forms.CheckBox()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape8 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.PnlModeCalcul.SuspendLayout()
        Me.PnlEraseValue.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextBox1
        '
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.Name = "TextBox1"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'TextBox2
        '
        resources.ApplyResources(Me.TextBox2, "TextBox2")
        Me.TextBox2.Name = "TextBox2"
        '
        'CheckBox1
        '
        resources.ApplyResources(Me.CheckBox1, "CheckBox1")
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        resources.ApplyResources(Me.CheckBox2, "CheckBox2")
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        resources.ApplyResources(Me.CheckBox3, "CheckBox3")
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'TextBox3
        '
        resources.ApplyResources(Me.TextBox3, "TextBox3")
        Me.TextBox3.Name = "TextBox3"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'LabelFunction
        '
        resources.ApplyResources(Me.LabelFunction, "LabelFunction")
        Me.LabelFunction.ForeColor = System.Drawing.Color.SteelBlue
        Me.LabelFunction.Name = "LabelFunction"
        '
        'TextBox4
        '
        resources.ApplyResources(Me.TextBox4, "TextBox4")
        Me.TextBox4.Name = "TextBox4"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'CheckBox4
        '
        resources.ApplyResources(Me.CheckBox4, "CheckBox4")
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'CheckBox5
        '
        resources.ApplyResources(Me.CheckBox5, "CheckBox5")
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.TextBox5)
        Me.Panel1.Controls.Add(Me.PnlModeCalcul)
        Me.Panel1.Controls.Add(Me.ComboBox5)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.ComboBoxSelect)
        Me.Panel1.Controls.Add(Me.LabelSettings)
        Me.Panel1.Controls.Add(Me.LabelMessage)
        Me.Panel1.Controls.Add(Me.txtComment)
        Me.Panel1.Controls.Add(Me.LabelButton)
        Me.Panel1.Controls.Add(Me.CheckBox5)
        Me.Panel1.Controls.Add(Me.CheckBox4)
        Me.Panel1.Controls.Add(Me.TextBox4)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.CheckBox3)
        Me.Panel1.Controls.Add(Me.CheckBox2)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.TextBox2)
        Me.Panel1.Controls.Add(Me.CheckBox1)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.TextBox1)
        Me.Panel1.Controls.Add(Me.TextBox3)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.LabelFunction)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'TextBox5
        '
        resources.ApplyResources(Me.TextBox5, "TextBox5")
        Me.TextBox5.Name = "TextBox5"
        '
        'ComboBox5
        '
        Me.ComboBox5.BannerTextColor = System.Drawing.SystemColors.WindowText
        Me.ComboBox5.BannerTextFont = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox5.Editable = False
        Me.ComboBox5.FormattingEnabled = False
        Me.ComboBox5.Id = "d85e53bf-b1fa-4ce7-a2b7-ab4ba6bbe393"
        resources.ApplyResources(Me.ComboBox5, "ComboBox5")
        Me.ComboBox5.Name = "ComboBox5"
        Me.ComboBox5.TextEditorWidth = 171
        Me.ComboBox5.UseVisualThemeForBackground = False
        Me.ComboBox5.UseVisualThemeForForeground = False
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'ComboBoxSelect
        '
        Me.ComboBoxSelect.BannerTextColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxSelect.BannerTextFont = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxSelect.Editable = False
        Me.ComboBoxSelect.FormattingEnabled = False
        Me.ComboBoxSelect.Id = "ec964bce-fae5-441d-afe1-e62a82acd4e1"
        resources.ApplyResources(Me.ComboBoxSelect, "ComboBoxSelect")
        Me.ComboBoxSelect.Name = "ComboBoxSelect"
        Me.ComboBoxSelect.TextEditorWidth = 211
        Me.ComboBoxSelect.UseVisualThemeForBackground = False
        Me.ComboBoxSelect.UseVisualThemeForForeground = False
        '
        'LabelSettings
        '
        resources.ApplyResources(Me.LabelSettings, "LabelSettings")
        Me.LabelSettings.ForeColor = System.Drawing.Color.SteelBlue
        Me.LabelSettings.Name = "LabelSettings"
        '
        'LabelMessage
        '
        resources.ApplyResources(Me.LabelMessage, "LabelMessage")
        Me.LabelMessage.ForeColor = System.Drawing.Color.SteelBlue
        Me.LabelMessage.Name = "LabelMessage"
        '
        'txtComment
        '
        Me.txtComment.BackColor = System.Drawing.SystemColors.Info
        Me.txtComment.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtComment.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.txtComment, "txtComment")
        Me.txtComment.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.txtComment.HideSelection = False
        Me.txtComment.Name = "txtComment"
        Me.txtComment.ReadOnly = True
        '
        'LabelButton
        '
        resources.ApplyResources(Me.LabelButton, "LabelButton")
        Me.LabelButton.ForeColor = System.Drawing.Color.SteelBlue
        Me.LabelButton.Name = "LabelButton"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape5, Me.LineShape2, Me.LineShape4, Me.LineBlue5, Me.LineShape1, Me.LineShape3, Me.LineBlue3, Me.LineBlue2, Me.LineBlue1})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape5
        '
        resources.ApplyResources(Me.LineShape5, "LineShape5")
        Me.LineShape5.Name = "LineShape5"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'LineShape4
        '
        resources.ApplyResources(Me.LineShape4, "LineShape4")
        Me.LineShape4.Name = "LineShape4"
        '
        'LineBlue5
        '
        resources.ApplyResources(Me.LineBlue5, "LineBlue5")
        Me.LineBlue5.Name = "LineBlue5"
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
        'LineBlue3
        '
        resources.ApplyResources(Me.LineBlue3, "LineBlue3")
        Me.LineBlue3.Name = "LineBlue3"
        '
        'LineBlue2
        '
        resources.ApplyResources(Me.LineBlue2, "LineBlue2")
        Me.LineBlue2.Name = "LineBlue2"
        '
        'LineBlue1
        '
        resources.ApplyResources(Me.LineBlue1, "LineBlue1")
        Me.LineBlue1.Name = "LineBlue1"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'ComboBox7
        '
        Me.ComboBox7.BannerTextColor = System.Drawing.SystemColors.WindowText
        Me.ComboBox7.BannerTextFont = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox7.Editable = False
        Me.ComboBox7.FormattingEnabled = False
        Me.ComboBox7.Id = "2b6d3d38-f6dc-48bd-9586-df43a899e36b"
        resources.ApplyResources(Me.ComboBox7, "ComboBox7")
        Me.ComboBox7.Name = "ComboBox7"
        Me.ComboBox7.TextEditorWidth = 172
        Me.ComboBox7.UseVisualThemeForBackground = False
        Me.ComboBox7.UseVisualThemeForForeground = False
        '
        'ComboBox6
        '
        Me.ComboBox6.BannerTextColor = System.Drawing.SystemColors.WindowText
        Me.ComboBox6.BannerTextFont = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox6.Editable = False
        Me.ComboBox6.FormattingEnabled = False
        Me.ComboBox6.Id = "7528fd18-06e6-4a92-bf3d-ec9dde08f71b"
        resources.ApplyResources(Me.ComboBox6, "ComboBox6")
        Me.ComboBox6.Name = "ComboBox6"
        Me.ComboBox6.TextEditorWidth = 172
        Me.ComboBox6.UseVisualThemeForBackground = False
        Me.ComboBox6.UseVisualThemeForForeground = False
        '
        'PnlModeCalcul
        '
        Me.PnlModeCalcul.BackColor = System.Drawing.SystemColors.Window
        Me.PnlModeCalcul.Controls.Add(Me.TextBox6)
        Me.PnlModeCalcul.Controls.Add(Me.Label9)
        Me.PnlModeCalcul.Controls.Add(Me.Label6)
        Me.PnlModeCalcul.Controls.Add(Me.Label7)
        Me.PnlModeCalcul.Controls.Add(Me.ComboBox6)
        Me.PnlModeCalcul.Controls.Add(Me.ComboBox7)
        Me.PnlModeCalcul.Controls.Add(Me.ShapeContainer2)
        resources.ApplyResources(Me.PnlModeCalcul, "PnlModeCalcul")
        Me.PnlModeCalcul.Name = "PnlModeCalcul"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'ShapeContainer2
        '
        resources.ApplyResources(Me.ShapeContainer2, "ShapeContainer2")
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape6, Me.LineShape7})
        Me.ShapeContainer2.TabStop = False
        '
        'LineShape6
        '
        resources.ApplyResources(Me.LineShape6, "LineShape6")
        Me.LineShape6.Name = "LineShape6"
        '
        'LineShape7
        '
        resources.ApplyResources(Me.LineShape7, "LineShape7")
        Me.LineShape7.Name = "LineShape7"
        '
        'PnlEraseValue
        '
        Me.PnlEraseValue.BackColor = System.Drawing.SystemColors.Window
        Me.PnlEraseValue.Controls.Add(Me.CheckBox9)
        Me.PnlEraseValue.Controls.Add(Me.CheckBox8)
        Me.PnlEraseValue.Controls.Add(Me.TextBox8)
        Me.PnlEraseValue.Controls.Add(Me.Label8)
        Me.PnlEraseValue.Controls.Add(Me.ShapeContainer3)
        resources.ApplyResources(Me.PnlEraseValue, "PnlEraseValue")
        Me.PnlEraseValue.Name = "PnlEraseValue"
        '
        'CheckBox9
        '
        resources.ApplyResources(Me.CheckBox9, "CheckBox9")
        Me.CheckBox9.Name = "CheckBox9"
        Me.CheckBox9.UseVisualStyleBackColor = True
        '
        'CheckBox8
        '
        resources.ApplyResources(Me.CheckBox8, "CheckBox8")
        Me.CheckBox8.Name = "CheckBox8"
        Me.CheckBox8.UseVisualStyleBackColor = True
        '
        'TextBox8
        '
        resources.ApplyResources(Me.TextBox8, "TextBox8")
        Me.TextBox8.Name = "TextBox8"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'ShapeContainer3
        '
        resources.ApplyResources(Me.ShapeContainer3, "ShapeContainer3")
        Me.ShapeContainer3.Name = "ShapeContainer3"
        Me.ShapeContainer3.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape8})
        Me.ShapeContainer3.TabStop = False
        '
        'LineShape8
        '
        resources.ApplyResources(Me.LineShape8, "LineShape8")
        Me.LineShape8.Name = "LineShape8"
        '
        'TextBox6
        '
        resources.ApplyResources(Me.TextBox6, "TextBox6")
        Me.TextBox6.Name = "TextBox6"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'frmBuiltInFunctions
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.PnlEraseValue)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBuiltInFunctions"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PnlModeCalcul.ResumeLayout(False)
        Me.PnlModeCalcul.PerformLayout()
        Me.PnlEraseValue.ResumeLayout(False)
        Me.PnlEraseValue.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents CheckBox3 As CheckBox
    Friend WithEvents TextBox3 As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents LabelFunction As Label
    Friend WithEvents TextBox4 As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents CheckBox4 As CheckBox
    Friend WithEvents CheckBox5 As CheckBox
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents LabelButton As Label
    Friend WithEvents LabelMessage As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents LabelSettings As Label
    Friend WithEvents ComboBoxSelect As Elegant.Ui.ComboBox
    Friend WithEvents ComboBox6 As Elegant.Ui.ComboBox
    Friend WithEvents ComboBox7 As Elegant.Ui.ComboBox
    Friend WithEvents PnlModeCalcul As Panel
    Friend WithEvents Label7 As Label
    Friend WithEvents PnlEraseValue As Panel
    Friend WithEvents CheckBox9 As CheckBox
    Friend WithEvents CheckBox8 As CheckBox
    Friend WithEvents TextBox8 As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents TextBox5 As TextBox
    Friend WithEvents ComboBox5 As Elegant.Ui.ComboBox
    Friend WithEvents txtComment As TextBox
    Friend WithEvents TextBox6 As TextBox
    Friend WithEvents Label9 As Label
    Private WithEvents ShapeContainer1 As PowerPacks.ShapeContainer
    Private WithEvents LineBlue1 As PowerPacks.LineShape
    Private WithEvents LineBlue2 As PowerPacks.LineShape
    Private WithEvents LineShape4 As PowerPacks.LineShape
    Private WithEvents LineBlue5 As PowerPacks.LineShape
    Private WithEvents LineShape1 As PowerPacks.LineShape
    Private WithEvents LineShape3 As PowerPacks.LineShape
    Private WithEvents LineBlue3 As PowerPacks.LineShape
    Private WithEvents LineShape2 As PowerPacks.LineShape
    Private WithEvents ShapeContainer2 As PowerPacks.ShapeContainer
    Private WithEvents LineShape6 As PowerPacks.LineShape
    Private WithEvents LineShape7 As PowerPacks.LineShape
    Private WithEvents ShapeContainer3 As PowerPacks.ShapeContainer
    Private WithEvents LineShape8 As PowerPacks.LineShape
    Private WithEvents LineShape5 As PowerPacks.LineShape
End Class
