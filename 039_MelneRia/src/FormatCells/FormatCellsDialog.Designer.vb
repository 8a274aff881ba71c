Imports Elegant.Ui
Namespace FormatCells
Partial Class FormatCellsDialog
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
        Me.tabControl1 = New Elegant.Ui.TabControl()
        Me.tabFont = New Elegant.Ui.TabPage()
        Me.ucFont = New MelneRia.ucFormatCellsFont()
        Me.tabNumber = New Elegant.Ui.TabPage()
        Me.ucNumber = New MelneRia.ucFormatCellsNumber()
        Me.tabAlignment = New Elegant.Ui.TabPage()
        Me.ucAlign = New MelneRia.ucFormatCellsAlignment()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.tabBorder = New Elegant.Ui.TabPage()
        Me.ucBorder = New MelneRia.ucFormatCellsBorder()
        Me.tabFill = New Elegant.Ui.TabPage()
        Me.ucFill = New MelneRia.ucFormatCellsFill()
        Me.tabProtection = New Elegant.Ui.TabPage()
        Me.txtProtectionInfo = New Elegant.Ui.TextBox()
        Me.chkHidden = New Elegant.Ui.CheckBox()
        Me.chkLocked = New Elegant.Ui.CheckBox()
        Me.tabDate = New Elegant.Ui.TabPage()
        Me.ucDate = New MelneRia.ucFormatCellsDate()
        Me.MoreColorsButton4 = New Elegant.Ui.MoreColorsButton()
        Me.MoreColorsButton1 = New Elegant.Ui.MoreColorsButton()
        Me.MoreColorsButton2 = New Elegant.Ui.MoreColorsButton()
        Me.Button1 = New Elegant.Ui.Button()
        Me.Button2 = New Elegant.Ui.Button()
        Me.Button3 = New Elegant.Ui.Button()
        Me.btnCancel = New Elegant.Ui.Button()
        Me.btnOk = New Elegant.Ui.Button()
        CType(Me.tabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabFont.SuspendLayout()
        Me.tabNumber.SuspendLayout()
        Me.tabAlignment.SuspendLayout()
        Me.tabBorder.SuspendLayout()
        Me.tabFill.SuspendLayout()
        Me.tabProtection.SuspendLayout()
        Me.tabDate.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabControl1
        '
        Me.tabControl1.Location = New System.Drawing.Point(5, 5)
        Me.tabControl1.Name = "tabControl1"
        Me.tabControl1.SelectedTabPage = Me.tabNumber
        Me.tabControl1.Size = New System.Drawing.Size(446, 385)
        Me.tabControl1.TabIndex = 1
        Me.tabControl1.TabPages.AddRange(New Elegant.Ui.TabPage() {Me.tabNumber, Me.tabAlignment, Me.tabFont, Me.tabBorder, Me.tabFill, Me.tabProtection, Me.tabDate})
        Me.tabControl1.Text = "TabControl1"
        '
        'tabFont
        '
        Me.tabFont.ActiveControl = Nothing
        Me.tabFont.Controls.Add(Me.ucFont)
        Me.tabFont.KeyTip = Nothing
        Me.tabFont.Name = "tabFont"
        Me.tabFont.Size = New System.Drawing.Size(444, 364)
        Me.tabFont.TabIndex = 2
        Me.tabFont.Text = "TabPage3"
        '
        'ucFont
        '
        Me.ucFont.Location = New System.Drawing.Point(0, 0)
        Me.ucFont.Name = "ucFont"
        Me.ucFont.Size = New System.Drawing.Size(444, 364)
        Me.ucFont.Strikethrough = False
        Me.ucFont.Subscript = False
        Me.ucFont.Superscript = False
        Me.ucFont.TabIndex = 0
        '
        'tabNumber
        '
        Me.tabNumber.ActiveControl = Nothing
        Me.tabNumber.Controls.Add(Me.ucNumber)
        Me.tabNumber.KeyTip = Nothing
        Me.tabNumber.Name = "tabNumber"
        Me.tabNumber.Size = New System.Drawing.Size(444, 364)
        Me.tabNumber.TabIndex = 0
        Me.tabNumber.Text = "TabPage1"
        '
        'ucNumber
        '
        Me.ucNumber.Location = New System.Drawing.Point(0, 0)
        Me.ucNumber.Name = "ucNumber"
        Me.ucNumber.NumberFormat = "General"
        Me.ucNumber.NumberFormatDefined = False
        Me.ucNumber.Size = New System.Drawing.Size(444, 364)
        Me.ucNumber.TabIndex = 0
        '
        'tabAlignment
        '
        Me.tabAlignment.ActiveControl = Nothing
        Me.tabAlignment.Controls.Add(Me.ucAlign)
        Me.tabAlignment.Controls.Add(Me.Button5)
        Me.tabAlignment.Controls.Add(Me.Button4)
        Me.tabAlignment.KeyTip = Nothing
        Me.tabAlignment.Name = "tabAlignment"
        Me.tabAlignment.Size = New System.Drawing.Size(444, 364)
        Me.tabAlignment.TabIndex = 1
        Me.tabAlignment.Text = "TabPage2"
        '
        'ucAlign
        '
        Me.ucAlign.Location = New System.Drawing.Point(0, 0)
        Me.ucAlign.MergeCells = False
        Me.ucAlign.Name = "ucAlign"
        Me.ucAlign.Orientation = 0
        Me.ucAlign.ShrinkToFit = False
        Me.ucAlign.Size = New System.Drawing.Size(434, 369)
        Me.ucAlign.TabIndex = 11
        Me.ucAlign.WrapText = False
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(311, 309)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(75, 23)
        Me.Button5.TabIndex = 10
        Me.Button5.Text = "Button5"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(216, 309)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 23)
        Me.Button4.TabIndex = 9
        Me.Button4.Text = "Button4"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'tabBorder
        '
        Me.tabBorder.ActiveControl = Nothing
        Me.tabBorder.Controls.Add(Me.ucBorder)
        Me.tabBorder.KeyTip = Nothing
        Me.tabBorder.Name = "tabBorder"
        Me.tabBorder.Size = New System.Drawing.Size(444, 364)
        Me.tabBorder.TabIndex = 3
        Me.tabBorder.Text = "TabPage4"
        '
        'ucBorder
        '
        Me.ucBorder.Location = New System.Drawing.Point(0, 0)
        Me.ucBorder.Name = "ucBorder"
        Me.ucBorder.Size = New System.Drawing.Size(444, 364)
        Me.ucBorder.TabIndex = 0
        '
        'tabFill
        '
        Me.tabFill.ActiveControl = Nothing
        Me.tabFill.Controls.Add(Me.ucFill)
        Me.tabFill.KeyTip = Nothing
        Me.tabFill.Name = "tabFill"
        Me.tabFill.Size = New System.Drawing.Size(444, 364)
        Me.tabFill.TabIndex = 4
        Me.tabFill.Text = "TabPage1"
        '
        'ucFill
        '
        Me.ucFill.Location = New System.Drawing.Point(0, 0)
        Me.ucFill.Name = "ucFill"
        Me.ucFill.Size = New System.Drawing.Size(444, 364)
        Me.ucFill.TabIndex = 0
        '
        'tabProtection
        '
        Me.tabProtection.ActiveControl = Nothing
        Me.tabProtection.Controls.Add(Me.txtProtectionInfo)
        Me.tabProtection.Controls.Add(Me.chkHidden)
        Me.tabProtection.Controls.Add(Me.chkLocked)
        Me.tabProtection.KeyTip = Nothing
        Me.tabProtection.Name = "tabProtection"
        Me.tabProtection.Size = New System.Drawing.Size(444, 364)
        Me.tabProtection.TabIndex = 5
        Me.tabProtection.Text = "TabPage2"
        '
        'txtProtectionInfo
        '
        Me.txtProtectionInfo.Id = "dca0c8fb-6c3d-43ed-a28a-f85d9563797b"
        Me.txtProtectionInfo.Location = New System.Drawing.Point(5, 63)
        Me.txtProtectionInfo.Multiline = True
        Me.txtProtectionInfo.Name = "txtProtectionInfo"
        Me.txtProtectionInfo.ReadOnly = True
        Me.txtProtectionInfo.Size = New System.Drawing.Size(428, 65)
        Me.txtProtectionInfo.TabIndex = 11
        Me.txtProtectionInfo.TextEditorWidth = 422
        '
        'chkHidden
        '
        Me.chkHidden.Id = "64c16d2d-c003-41ec-b541-a131b7d4486f"
        Me.chkHidden.Location = New System.Drawing.Point(6, 32)
        Me.chkHidden.Name = "chkHidden"
        Me.chkHidden.Size = New System.Drawing.Size(235, 23)
        Me.chkHidden.TabIndex = 1
        Me.chkHidden.Text = "CheckBox2"
        '
        'chkLocked
        '
        Me.chkLocked.Id = "5479b778-b2fb-4222-9273-5e9ec5440b34"
        Me.chkLocked.Location = New System.Drawing.Point(6, 8)
        Me.chkLocked.Name = "chkLocked"
        Me.chkLocked.Size = New System.Drawing.Size(235, 23)
        Me.chkLocked.TabIndex = 0
        Me.chkLocked.Text = "CheckBox1"
        '
        'tabDate
        '
        Me.tabDate.ActiveControl = Nothing
        Me.tabDate.Controls.Add(Me.ucDate)
        Me.tabDate.KeyTip = Nothing
        Me.tabDate.Name = "tabDate"
        Me.tabDate.Size = New System.Drawing.Size(444, 364)
        Me.tabDate.TabIndex = 6
        Me.tabDate.Text = "Date"
        '
        'ucDate
        '
        Me.ucDate.Location = New System.Drawing.Point(3, 3)
        Me.ucDate.Name = "ucDate"
        Me.ucDate.NumberFormat = Nothing
        Me.ucDate.NumberFormatDefined = False
        Me.ucDate.Size = New System.Drawing.Size(438, 358)
        Me.ucDate.TabIndex = 0
        '
        'MoreColorsButton4
        '
        Me.MoreColorsButton4.Id = "2be9bed3-780d-4ac8-a8c0-3700df830f4a"
        Me.MoreColorsButton4.Location = New System.Drawing.Point(0, 0)
        Me.MoreColorsButton4.Name = "MoreColorsButton4"
        Me.MoreColorsButton4.Size = New System.Drawing.Size(144, 21)
        Me.MoreColorsButton4.TabIndex = 2
        '
        'MoreColorsButton1
        '
        Me.MoreColorsButton1.Id = "4a45be13-4a0e-4916-9859-5db4e4b45393"
        Me.MoreColorsButton1.Location = New System.Drawing.Point(0, 0)
        Me.MoreColorsButton1.Name = "MoreColorsButton1"
        Me.MoreColorsButton1.Size = New System.Drawing.Size(144, 21)
        Me.MoreColorsButton1.TabIndex = 2
        '
        'MoreColorsButton2
        '
        Me.MoreColorsButton2.Id = "5bf06940-00b2-4bab-bfe1-3a50c933feff"
        Me.MoreColorsButton2.Location = New System.Drawing.Point(0, 0)
        Me.MoreColorsButton2.Name = "MoreColorsButton2"
        Me.MoreColorsButton2.Size = New System.Drawing.Size(144, 21)
        Me.MoreColorsButton2.TabIndex = 2
        '
        'Button1
        '
        Me.Button1.Id = "222faa21-60b7-4e83-a3fe-9c297c7151a2"
        Me.Button1.Location = New System.Drawing.Point(0, 0)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(126, 21)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "Button1"
        '
        'Button2
        '
        Me.Button2.Id = "1099f464-2120-488f-b64a-b6c841489e06"
        Me.Button2.Location = New System.Drawing.Point(0, 21)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(126, 21)
        Me.Button2.TabIndex = 4
        Me.Button2.Text = "Button2"
        '
        'Button3
        '
        Me.Button3.Id = "69e1657d-1707-4307-a279-fd72ead3a7e4"
        Me.Button3.Location = New System.Drawing.Point(0, 42)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(126, 21)
        Me.Button3.TabIndex = 5
        Me.Button3.Text = "Button3"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Id = "499880e7-f369-4842-9aae-7dfb94058aeb"
        Me.btnCancel.Location = New System.Drawing.Point(376, 394)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Button5"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Id = "8fbbacd6-e13e-46c6-b39c-dcf15f3339eb"
        Me.btnOk.Location = New System.Drawing.Point(295, 394)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 6
        Me.btnOk.Text = "Button4"
        '
        'FormatCellsDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(456, 423)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.tabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormatCellsDialog"
        Me.Text = "frmFormatCells"
        CType(Me.tabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabFont.ResumeLayout(False)
        Me.tabNumber.ResumeLayout(False)
        Me.tabAlignment.ResumeLayout(False)
        Me.tabBorder.ResumeLayout(False)
        Me.tabFill.ResumeLayout(False)
        Me.tabProtection.ResumeLayout(False)
        Me.tabProtection.PerformLayout()
        Me.tabDate.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabControl1 As Elegant.Ui.TabControl
    Friend WithEvents tabBorder As Elegant.Ui.TabPage
    Friend WithEvents tabNumber As Elegant.Ui.TabPage
    Friend WithEvents tabAlignment As Elegant.Ui.TabPage
    Friend WithEvents tabFont As Elegant.Ui.TabPage
    Friend WithEvents Button1 As Elegant.Ui.Button
    Friend WithEvents Button2 As Elegant.Ui.Button
    Friend WithEvents Button3 As Elegant.Ui.Button
    Friend WithEvents tabProtection As Elegant.Ui.TabPage
    Friend WithEvents tabFill As Elegant.Ui.TabPage
    Friend WithEvents btnCancel As Elegant.Ui.Button
    Friend WithEvents btnOk As Elegant.Ui.Button
    Friend WithEvents MoreColorsButton1 As Elegant.Ui.MoreColorsButton
    Friend WithEvents chkHidden As Elegant.Ui.CheckBox
    Friend WithEvents chkLocked As Elegant.Ui.CheckBox
    Friend WithEvents txtProtectionInfo As Elegant.Ui.TextBox
    Friend WithEvents MoreColorsButton2 As Elegant.Ui.MoreColorsButton
    Friend WithEvents MoreColorsButton4 As Elegant.Ui.MoreColorsButton
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents ucAlign As ucFormatCellsAlignment
    Friend WithEvents ucFont As ucFormatCellsFont
    Friend WithEvents ucBorder As ucFormatCellsBorder
    Friend WithEvents ucFill As ucFormatCellsFill
    Friend WithEvents tabDate As Elegant.Ui.TabPage
    Friend WithEvents ucDate As ucFormatCellsDate
    Friend WithEvents ucNumber As ucFormatCellsNumber
End Class
End Namespace
