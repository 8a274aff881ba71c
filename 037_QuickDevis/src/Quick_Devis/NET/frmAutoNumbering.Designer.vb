Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAutoNumbering
    Inherits MelneRia.WebForm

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAutoNumbering))
        Me.chkAutoNumbering = New System.Windows.Forms.CheckBox()
        Me.TextBoxBegins = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.NbLevel = New System.Windows.Forms.Label()
        Me.MinusLevel = New System.Windows.Forms.Button()
        Me.PlusLevel = New System.Windows.Forms.Button()
        Me.RadioButtonNumeric = New System.Windows.Forms.RadioButton()
        Me.RadioButtonRoman = New System.Windows.Forms.RadioButton()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.lblText = New System.Windows.Forms.Label()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.TextBoxIncrement = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.RdbRenumberBranch = New System.Windows.Forms.RadioButton()
        Me.RdbRenumberAll = New System.Windows.Forms.RadioButton()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TextBoxVariable = New System.Windows.Forms.TextBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.RadioButtonText = New System.Windows.Forms.RadioButton()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.Panel2.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkAutoNumbering
        '
        resources.ApplyResources(Me.chkAutoNumbering, "chkAutoNumbering")
        Me.chkAutoNumbering.Name = "chkAutoNumbering"
        Me.chkAutoNumbering.UseVisualStyleBackColor = True
        '
        'TextBoxBegins
        '
        resources.ApplyResources(Me.TextBoxBegins, "TextBoxBegins")
        Me.TextBoxBegins.Name = "TextBoxBegins"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label10.Name = "Label10"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label11.Name = "Label11"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'btnApply
        '
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.btnApply.BackColor = System.Drawing.SystemColors.Control
        Me.btnApply.Name = "btnApply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'NbLevel
        '
        resources.ApplyResources(Me.NbLevel, "NbLevel")
        Me.NbLevel.Name = "NbLevel"
        '
        'MinusLevel
        '
        resources.ApplyResources(Me.MinusLevel, "MinusLevel")
        Me.MinusLevel.Name = "MinusLevel"
        Me.MinusLevel.UseVisualStyleBackColor = True
        '
        'PlusLevel
        '
        resources.ApplyResources(Me.PlusLevel, "PlusLevel")
        Me.PlusLevel.Name = "PlusLevel"
        Me.PlusLevel.UseVisualStyleBackColor = True
        '
        'RadioButtonNumeric
        '
        resources.ApplyResources(Me.RadioButtonNumeric, "RadioButtonNumeric")
        Me.RadioButtonNumeric.Checked = True
        Me.RadioButtonNumeric.Name = "RadioButtonNumeric"
        Me.RadioButtonNumeric.TabStop = True
        Me.RadioButtonNumeric.UseVisualStyleBackColor = True
        '
        'RadioButtonRoman
        '
        resources.ApplyResources(Me.RadioButtonRoman, "RadioButtonRoman")
        Me.RadioButtonRoman.Name = "RadioButtonRoman"
        Me.RadioButtonRoman.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.TreeView1)
        Me.Panel2.Controls.Add(Me.lblText)
        Me.Panel2.Controls.Add(Me.btnInfo)
        Me.Panel2.Controls.Add(Me.chkAutoNumbering)
        Me.Panel2.Controls.Add(Me.TextBoxIncrement)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.RdbRenumberBranch)
        Me.Panel2.Controls.Add(Me.RdbRenumberAll)
        Me.Panel2.Controls.Add(Me.Label11)
        Me.Panel2.Controls.Add(Me.Panel7)
        Me.Panel2.Controls.Add(Me.Panel6)
        Me.Panel2.Controls.Add(Me.PlusLevel)
        Me.Panel2.Controls.Add(Me.MinusLevel)
        Me.Panel2.Controls.Add(Me.NbLevel)
        Me.Panel2.Controls.Add(Me.Label10)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.TextBoxBegins)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.ShapeContainer1)
        Me.Panel2.Name = "Panel2"
        '
        'TreeView1
        '
        resources.ApplyResources(Me.TreeView1, "TreeView1")
        Me.TreeView1.ImageList = Me.ImageList2
        Me.TreeView1.ItemHeight = 16
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Nodes.AddRange(New System.Windows.Forms.TreeNode() {CType(resources.GetObject("TreeView1.Nodes"), System.Windows.Forms.TreeNode)})
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "Folder.png")
        Me.ImageList2.Images.SetKeyName(1, "SelectedFolder.png")
        Me.ImageList2.Images.SetKeyName(2, "minute.png")
        Me.ImageList2.Images.SetKeyName(3, "selectedminute.png")
        Me.ImageList2.Images.SetKeyName(4, "folderClose1.png")
        Me.ImageList2.Images.SetKeyName(5, "selectedfolderClose.png")
        Me.ImageList2.Images.SetKeyName(6, "FolderOption.png")
        Me.ImageList2.Images.SetKeyName(7, "SelectedFolderOption.png")
        Me.ImageList2.Images.SetKeyName(8, "minuteOption.png")
        Me.ImageList2.Images.SetKeyName(9, "selectedminuteOption.png")
        Me.ImageList2.Images.SetKeyName(10, "folderCloseOption.png")
        Me.ImageList2.Images.SetKeyName(11, "selectedfolderCloseOption.png")
        Me.ImageList2.Images.SetKeyName(12, "minuteTotal.png")
        Me.ImageList2.Images.SetKeyName(13, "selectedminuteTotal.png")
        Me.ImageList2.Images.SetKeyName(14, "minuteforce.png")
        Me.ImageList2.Images.SetKeyName(15, "selectedminuteForce.png")
        Me.ImageList2.Images.SetKeyName(16, "minuteForceTotal.png")
        Me.ImageList2.Images.SetKeyName(17, "selectedminuteTotalForce.png")
        Me.ImageList2.Images.SetKeyName(18, "minuteTotalOption.png")
        Me.ImageList2.Images.SetKeyName(19, "selectedminuteOptionTotal.png")
        Me.ImageList2.Images.SetKeyName(20, "minuteForceOption.png")
        Me.ImageList2.Images.SetKeyName(21, "selectedminuteEorceOption.png")
        Me.ImageList2.Images.SetKeyName(22, "minuteForceOptionTotal.png")
        Me.ImageList2.Images.SetKeyName(23, "selectedminuteforceOptionTotal.png")
        Me.ImageList2.Images.SetKeyName(24, "data_estimate_16.png")
        Me.ImageList2.Images.SetKeyName(25, "chapeau_minute_environnement_16.png")
        '
        'lblText
        '
        resources.ApplyResources(Me.lblText, "lblText")
        Me.lblText.BackColor = System.Drawing.SystemColors.Info
        Me.lblText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText.Name = "lblText"
        '
        'btnInfo
        '
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "fdc399e1-35a1-4c7e-af6b-6456760024af"
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.ScreenTip.Caption = resources.GetString("btnInfo.ScreenTip.Caption")
        Me.btnInfo.ScreenTip.Text = resources.GetString("btnInfo.ScreenTip.Text")
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForBackground = False
        Me.btnInfo.UseVisualThemeForForeground = False
        '
        'TextBoxIncrement
        '
        resources.ApplyResources(Me.TextBoxIncrement, "TextBoxIncrement")
        Me.TextBoxIncrement.Name = "TextBoxIncrement"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'RdbRenumberBranch
        '
        resources.ApplyResources(Me.RdbRenumberBranch, "RdbRenumberBranch")
        Me.RdbRenumberBranch.Name = "RdbRenumberBranch"
        Me.RdbRenumberBranch.TabStop = True
        Me.RdbRenumberBranch.UseVisualStyleBackColor = True
        '
        'RdbRenumberAll
        '
        resources.ApplyResources(Me.RdbRenumberAll, "RdbRenumberAll")
        Me.RdbRenumberAll.Name = "RdbRenumberAll"
        Me.RdbRenumberAll.TabStop = True
        Me.RdbRenumberAll.UseVisualStyleBackColor = True
        '
        'Panel7
        '
        Me.Panel7.BackColor = System.Drawing.SystemColors.Control
        Me.Panel7.Controls.Add(Me.Label13)
        Me.Panel7.Controls.Add(Me.TextBoxVariable)
        resources.ApplyResources(Me.Panel7, "Panel7")
        Me.Panel7.Name = "Panel7"
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'TextBoxVariable
        '
        resources.ApplyResources(Me.TextBoxVariable, "TextBoxVariable")
        Me.TextBoxVariable.Name = "TextBoxVariable"
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.SystemColors.Control
        Me.Panel6.Controls.Add(Me.RadioButtonText)
        Me.Panel6.Controls.Add(Me.RadioButtonRoman)
        Me.Panel6.Controls.Add(Me.RadioButtonNumeric)
        resources.ApplyResources(Me.Panel6, "Panel6")
        Me.Panel6.Name = "Panel6"
        '
        'RadioButtonText
        '
        resources.ApplyResources(Me.RadioButtonText, "RadioButtonText")
        Me.RadioButtonText.Name = "RadioButtonText"
        Me.RadioButtonText.UseVisualStyleBackColor = True
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape4, Me.LineShape3, Me.LineShape2, Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape4
        '
        resources.ApplyResources(Me.LineShape4, "LineShape4")
        Me.LineShape4.Name = "LineShape4"
        '
        'LineShape3
        '
        resources.ApplyResources(Me.LineShape3, "LineShape3")
        Me.LineShape3.Name = "LineShape3"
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
        'BtnOK
        '
        resources.ApplyResources(Me.BtnOK, "BtnOK")
        Me.BtnOK.BackColor = System.Drawing.SystemColors.Control
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'frmAutoNumbering
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.btnApply)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAutoNumbering"
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkAutoNumbering As CheckBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TextBoxBegins As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents btnApply As Button
    Friend WithEvents PlusLevel As Button
    Friend WithEvents MinusLevel As Button
    Friend WithEvents NbLevel As Label
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel7 As Panel
    Friend WithEvents Label13 As Label
    Friend WithEvents TextBoxVariable As TextBox
    Friend WithEvents Panel6 As Panel
    Friend WithEvents RadioButtonRoman As RadioButton
    Friend WithEvents RadioButtonNumeric As RadioButton
    Friend WithEvents TextBoxIncrement As TextBox
    Friend WithEvents RadioButtonText As RadioButton
    Friend WithEvents ShapeContainer1 As PowerPacks.ShapeContainer
    Friend WithEvents LineShape3 As PowerPacks.LineShape
    Friend WithEvents LineShape2 As PowerPacks.LineShape
    Friend WithEvents LineShape1 As PowerPacks.LineShape
    Friend WithEvents RdbRenumberBranch As RadioButton
    Friend WithEvents RdbRenumberAll As RadioButton
    Friend WithEvents LineShape4 As PowerPacks.LineShape
    Friend WithEvents Label2 As Label
    Friend WithEvents BtnOK As Button
    Friend WithEvents lblText As Label
    Friend WithEvents btnInfo As Elegant.Ui.Button
    Friend WithEvents TreeView1 As TreeView
    Friend WithEvents ImageList2 As ImageList
End Class
End Namespace
