Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFonts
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFonts))
        Me.WorkbookView1 = New SpreadsheetGear.Windows.Forms.WorkbookView()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ApplyToSelectedRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplyToAllRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplyToSelectedColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplyToAllColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplyTotalsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.rbSelectedRows = New System.Windows.Forms.RadioButton()
        Me.rbAllRows = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblText = New System.Windows.Forms.Label()
        Me.chkMinutes = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.ColorDialog1 = New Elegant.Ui.ColorDialog()
        Me.pnlUp = New Elegant.Ui.Panel()
        Me.StatusBar1 = New Elegant.Ui.StatusBar()
        Me.StatusBarNotificationsArea1 = New Elegant.Ui.StatusBarNotificationsArea()
        Me.StatusBarPane2 = New Elegant.Ui.StatusBarPane()
        Me.cmbFontFamily1 = New Elegant.Ui.FontComboBox()
        Me.cmbFontSize1 = New Elegant.Ui.ComboBox()
        Me.btnBold1 = New Elegant.Ui.ToggleButton()
        Me.btnItalic1 = New Elegant.Ui.ToggleButton()
        Me.btnUnderline1 = New Elegant.Ui.ToggleButton()
        Me.btnStrikeout1 = New Elegant.Ui.ToggleButton()
        Me.btnBackground1 = New Elegant.Ui.Button()
        Me.btnForeground1 = New Elegant.Ui.Button()
        Me.btnJustifyLeft1 = New Elegant.Ui.ToggleButton()
        Me.btnJustifyCenter1 = New Elegant.Ui.ToggleButton()
        Me.btnJustifyRight1 = New Elegant.Ui.ToggleButton()
        Me.btnJustifyFull1 = New Elegant.Ui.ToggleButton()
        Me.StatusBarPane4 = New Elegant.Ui.StatusBarPane()
        Me.StatusBarControlsArea1 = New Elegant.Ui.StatusBarControlsArea()
        Me.pnlFond = New Elegant.Ui.Panel()
        Me.lblActiveFonts = New System.Windows.Forms.Label()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlUp.SuspendLayout()
        Me.StatusBar1.SuspendLayout()
        Me.StatusBarNotificationsArea1.SuspendLayout()
        Me.StatusBarPane2.SuspendLayout()
        Me.pnlFond.SuspendLayout()
        Me.SuspendLayout()
        '
        'WorkbookView1
        '
        Me.WorkbookView1.AllowChartExplorer = False
        Me.WorkbookView1.AllowEditCommands = False
        Me.WorkbookView1.AllowRangeExplorer = False
        Me.WorkbookView1.AllowShapeExplorer = False
        Me.WorkbookView1.AllowWorkbookDesigner = False
        Me.WorkbookView1.AllowWorkbookExplorer = False
        Me.WorkbookView1.DisplayReference = "Sheet1!A1:B15"
        resources.ApplyResources(Me.WorkbookView1, "WorkbookView1")
        Me.WorkbookView1.FormulaBar = Nothing
        Me.WorkbookView1.Name = "WorkbookView1"
        Me.WorkbookView1.WorkbookSetState = resources.GetString("WorkbookView1.WorkbookSetState")
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ApplyToSelectedRowsToolStripMenuItem, Me.ApplyToAllRowsToolStripMenuItem, Me.ApplyToSelectedColumnsToolStripMenuItem, Me.ApplyToAllColumnsToolStripMenuItem, Me.ApplyTotalsToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'ApplyToSelectedRowsToolStripMenuItem
        '
        Me.ApplyToSelectedRowsToolStripMenuItem.Name = "ApplyToSelectedRowsToolStripMenuItem"
        resources.ApplyResources(Me.ApplyToSelectedRowsToolStripMenuItem, "ApplyToSelectedRowsToolStripMenuItem")
        '
        'ApplyToAllRowsToolStripMenuItem
        '
        Me.ApplyToAllRowsToolStripMenuItem.Name = "ApplyToAllRowsToolStripMenuItem"
        resources.ApplyResources(Me.ApplyToAllRowsToolStripMenuItem, "ApplyToAllRowsToolStripMenuItem")
        '
        'ApplyToSelectedColumnsToolStripMenuItem
        '
        Me.ApplyToSelectedColumnsToolStripMenuItem.Name = "ApplyToSelectedColumnsToolStripMenuItem"
        resources.ApplyResources(Me.ApplyToSelectedColumnsToolStripMenuItem, "ApplyToSelectedColumnsToolStripMenuItem")
        '
        'ApplyToAllColumnsToolStripMenuItem
        '
        Me.ApplyToAllColumnsToolStripMenuItem.Name = "ApplyToAllColumnsToolStripMenuItem"
        resources.ApplyResources(Me.ApplyToAllColumnsToolStripMenuItem, "ApplyToAllColumnsToolStripMenuItem")
        '
        'ApplyTotalsToolStripMenuItem
        '
        Me.ApplyTotalsToolStripMenuItem.Name = "ApplyTotalsToolStripMenuItem"
        resources.ApplyResources(Me.ApplyTotalsToolStripMenuItem, "ApplyTotalsToolStripMenuItem")
        '
        'rbSelectedRows
        '
        resources.ApplyResources(Me.rbSelectedRows, "rbSelectedRows")
        Me.rbSelectedRows.Name = "rbSelectedRows"
        Me.rbSelectedRows.UseVisualStyleBackColor = True
        '
        'rbAllRows
        '
        resources.ApplyResources(Me.rbAllRows, "rbAllRows")
        Me.rbAllRows.Checked = True
        Me.rbAllRows.Name = "rbAllRows"
        Me.rbAllRows.TabStop = True
        Me.rbAllRows.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lblText)
        Me.Panel1.Controls.Add(Me.chkMinutes)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.btnInfo)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.rbAllRows)
        Me.Panel1.Controls.Add(Me.rbSelectedRows)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'lblText
        '
        resources.ApplyResources(Me.lblText, "lblText")
        Me.lblText.BackColor = System.Drawing.SystemColors.Info
        Me.lblText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText.Name = "lblText"
        '
        'chkMinutes
        '
        resources.ApplyResources(Me.chkMinutes, "chkMinutes")
        Me.chkMinutes.Name = "chkMinutes"
        Me.chkMinutes.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'btnInfo
        '
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "77bd0b3f-1e52-4b4c-a27a-54e088266d44"
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.ScreenTip.Caption = resources.GetString("btnInfo.ScreenTip.Caption")
        Me.btnInfo.ScreenTip.Image = My.Resources.Resources.info
        Me.btnInfo.ScreenTip.Text = resources.GetString("btnInfo.ScreenTip.Text")
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForBackground = False
        Me.btnInfo.UseVisualThemeForForeground = False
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
        'pnlUp
        '
        Me.pnlUp.Controls.Add(Me.StatusBar1)
        resources.ApplyResources(Me.pnlUp, "pnlUp")
        Me.pnlUp.Name = "pnlUp"
        '
        'StatusBar1
        '
        Me.StatusBar1.Controls.Add(Me.StatusBarNotificationsArea1)
        Me.StatusBar1.Controls.Add(Me.StatusBarControlsArea1)
        Me.StatusBar1.ControlsArea = Me.StatusBarControlsArea1
        resources.ApplyResources(Me.StatusBar1, "StatusBar1")
        Me.StatusBar1.IntegrateWithForm = False
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.NotificationsArea = Me.StatusBarNotificationsArea1
        '
        'StatusBarNotificationsArea1
        '
        Me.StatusBarNotificationsArea1.Controls.Add(Me.StatusBarPane2)
        Me.StatusBarNotificationsArea1.Controls.Add(Me.StatusBarPane4)
        resources.ApplyResources(Me.StatusBarNotificationsArea1, "StatusBarNotificationsArea1")
        Me.StatusBarNotificationsArea1.Name = "StatusBarNotificationsArea1"
        '
        'StatusBarPane2
        '
        Me.StatusBarPane2.Controls.Add(Me.cmbFontFamily1)
        Me.StatusBarPane2.Controls.Add(Me.cmbFontSize1)
        Me.StatusBarPane2.Controls.Add(Me.btnBold1)
        Me.StatusBarPane2.Controls.Add(Me.btnItalic1)
        Me.StatusBarPane2.Controls.Add(Me.btnUnderline1)
        Me.StatusBarPane2.Controls.Add(Me.btnStrikeout1)
        Me.StatusBarPane2.Controls.Add(Me.btnBackground1)
        Me.StatusBarPane2.Controls.Add(Me.btnForeground1)
        Me.StatusBarPane2.Controls.Add(Me.btnJustifyLeft1)
        Me.StatusBarPane2.Controls.Add(Me.btnJustifyCenter1)
        Me.StatusBarPane2.Controls.Add(Me.btnJustifyRight1)
        Me.StatusBarPane2.Controls.Add(Me.btnJustifyFull1)
        resources.ApplyResources(Me.StatusBarPane2, "StatusBarPane2")
        Me.StatusBarPane2.Name = "StatusBarPane2"
        '
        'cmbFontFamily1
        '
        Me.cmbFontFamily1.DisplayMember = "Name"
        Me.cmbFontFamily1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbFontFamily1.DropDownHeight = 400
        Me.cmbFontFamily1.DropDownWidth = 200
        Me.cmbFontFamily1.FormattingEnabled = False
        Me.cmbFontFamily1.Id = "eb0d6634-853d-47ce-9cf0-7b95cd1fcb56"
        resources.ApplyResources(Me.cmbFontFamily1, "cmbFontFamily1")
        Me.cmbFontFamily1.Name = "cmbFontFamily1"
        '
        'cmbFontSize1
        '
        Me.cmbFontSize1.FormattingEnabled = False
        Me.cmbFontSize1.Id = "431bece1-5858-4680-be0f-db9478420ec6"
        resources.ApplyResources(Me.cmbFontSize1, "cmbFontSize1")
        Me.cmbFontSize1.Name = "cmbFontSize1"
        Me.cmbFontSize1.TextEditorWidth = 12
        '
        'btnBold1
        '
        resources.ApplyResources(Me.btnBold1, "btnBold1")
        Me.btnBold1.Id = "aa88c022-fd07-4434-96fa-50de5876cfad"
        Me.btnBold1.Name = "btnBold1"
        Me.btnBold1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnBold1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnBold1.Tag = "Bold"
        '
        'btnItalic1
        '
        resources.ApplyResources(Me.btnItalic1, "btnItalic1")
        Me.btnItalic1.Id = "f146d375-3031-4e3d-aba2-d6aee07f3e8b"
        Me.btnItalic1.Name = "btnItalic1"
        Me.btnItalic1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnItalic1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnItalic1.Tag = "Italic"
        '
        'btnUnderline1
        '
        resources.ApplyResources(Me.btnUnderline1, "btnUnderline1")
        Me.btnUnderline1.Id = "d46755b1-738b-471b-aac3-594a72f2742b"
        Me.btnUnderline1.Name = "btnUnderline1"
        Me.btnUnderline1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnUnderline1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnUnderline1.Tag = "Underline"
        '
        'btnStrikeout1
        '
        resources.ApplyResources(Me.btnStrikeout1, "btnStrikeout1")
        Me.btnStrikeout1.Id = "3d0217a2-2fb9-4e95-85c7-cd2100f79341"
        Me.btnStrikeout1.Name = "btnStrikeout1"
        Me.btnStrikeout1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnStrikeout1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnStrikeout1.Tag = "Strikeout"
        '
        'btnBackground1
        '
        resources.ApplyResources(Me.btnBackground1, "btnBackground1")
        Me.btnBackground1.Id = "ba971895-8617-407d-bcf1-2891509d5e7e"
        Me.btnBackground1.Name = "btnBackground1"
        Me.btnBackground1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnBackground1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnBackground1.Tag = ""
        '
        'btnForeground1
        '
        resources.ApplyResources(Me.btnForeground1, "btnForeground1")
        Me.btnForeground1.Id = "a3cd28d9-dcfe-474a-b476-d644399a357d"
        Me.btnForeground1.Name = "btnForeground1"
        Me.btnForeground1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnForeground1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnForeground1.Tag = ""
        '
        'btnJustifyLeft1
        '
        resources.ApplyResources(Me.btnJustifyLeft1, "btnJustifyLeft1")
        Me.btnJustifyLeft1.Id = "0f6d27e6-f9c5-4793-9148-e263e5cd0fee"
        Me.btnJustifyLeft1.Name = "btnJustifyLeft1"
        Me.btnJustifyLeft1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnJustifyLeft1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnJustifyLeft1.Tag = "JustifyLeft"
        '
        'btnJustifyCenter1
        '
        resources.ApplyResources(Me.btnJustifyCenter1, "btnJustifyCenter1")
        Me.btnJustifyCenter1.Id = "3f40cf32-555f-43fb-8aaa-fd0925ec8ce5"
        Me.btnJustifyCenter1.Name = "btnJustifyCenter1"
        Me.btnJustifyCenter1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnJustifyCenter1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnJustifyCenter1.Tag = "JustifyCenter"
        '
        'btnJustifyRight1
        '
        resources.ApplyResources(Me.btnJustifyRight1, "btnJustifyRight1")
        Me.btnJustifyRight1.Id = "95c194b7-1750-414e-a47d-812be4d8c055"
        Me.btnJustifyRight1.Name = "btnJustifyRight1"
        Me.btnJustifyRight1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnJustifyRight1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnJustifyRight1.Tag = "JustifyRight"
        '
        'btnJustifyFull1
        '
        resources.ApplyResources(Me.btnJustifyFull1, "btnJustifyFull1")
        Me.btnJustifyFull1.Id = "b2caa234-5015-45ed-a1cd-09eab1a7fecd"
        Me.btnJustifyFull1.Name = "btnJustifyFull1"
        Me.btnJustifyFull1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnJustifyFull1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnJustifyFull1.Tag = "JustifyFill"
        '
        'StatusBarPane4
        '
        resources.ApplyResources(Me.StatusBarPane4, "StatusBarPane4")
        Me.StatusBarPane4.Name = "StatusBarPane4"
        '
        'StatusBarControlsArea1
        '
        resources.ApplyResources(Me.StatusBarControlsArea1, "StatusBarControlsArea1")
        Me.StatusBarControlsArea1.Name = "StatusBarControlsArea1"
        '
        'pnlFond
        '
        Me.pnlFond.Controls.Add(Me.lblActiveFonts)
        Me.pnlFond.Controls.Add(Me.btnApply)
        Me.pnlFond.Controls.Add(Me.btnCancel)
        Me.pnlFond.Controls.Add(Me.btnOK)
        Me.pnlFond.Controls.Add(Me.WorkbookView1)
        Me.pnlFond.Controls.Add(Me.Panel1)
        resources.ApplyResources(Me.pnlFond, "pnlFond")
        Me.pnlFond.Name = "pnlFond"
        '
        'lblActiveFonts
        '
        resources.ApplyResources(Me.lblActiveFonts, "lblActiveFonts")
        Me.lblActiveFonts.Name = "lblActiveFonts"
        '
        'btnApply
        '
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.btnApply.Name = "btnApply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'frmFonts
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.pnlFond)
        Me.Controls.Add(Me.pnlUp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFonts"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlUp.ResumeLayout(False)
        Me.pnlUp.PerformLayout()
        Me.StatusBar1.ResumeLayout(False)
        Me.StatusBar1.PerformLayout()
        Me.StatusBarNotificationsArea1.ResumeLayout(False)
        Me.StatusBarNotificationsArea1.PerformLayout()
        Me.StatusBarPane2.ResumeLayout(False)
        Me.StatusBarPane2.PerformLayout()
        Me.pnlFond.ResumeLayout(False)
        Me.pnlFond.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WorkbookView1 As SpreadsheetGear.Windows.Forms.WorkbookView
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents ApplyToSelectedRowsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ApplyToAllRowsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ApplyToSelectedColumnsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ApplyToAllColumnsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ApplyTotalsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents rbSelectedRows As RadioButton
    Friend WithEvents rbAllRows As RadioButton
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents ShapeContainer1 As PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As PowerPacks.LineShape
    Friend WithEvents ColorDialog1 As Elegant.Ui.ColorDialog
    Friend WithEvents pnlUp As Elegant.Ui.Panel
    Friend WithEvents pnlFond As Elegant.Ui.Panel
    Friend WithEvents StatusBar1 As Elegant.Ui.StatusBar
    Friend WithEvents StatusBarNotificationsArea1 As Elegant.Ui.StatusBarNotificationsArea
    Friend WithEvents StatusBarPane2 As Elegant.Ui.StatusBarPane
    Friend WithEvents lblText As Label
    Friend WithEvents btnApply As Button
    Friend WithEvents btnInfo As Elegant.Ui.Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents StatusBarPane4 As Elegant.Ui.StatusBarPane
    Friend WithEvents btnBackground1 As Elegant.Ui.Button
    Friend WithEvents btnForeground1 As Elegant.Ui.Button
    Friend WithEvents StatusBarControlsArea1 As Elegant.Ui.StatusBarControlsArea
    Friend WithEvents cmbFontSize1 As Elegant.Ui.ComboBox
    Friend WithEvents cmbFontFamily1 As Elegant.Ui.FontComboBox
    Friend WithEvents btnBold1 As Elegant.Ui.ToggleButton
    Friend WithEvents btnItalic1 As Elegant.Ui.ToggleButton
    Friend WithEvents btnUnderline1 As Elegant.Ui.ToggleButton
    Friend WithEvents btnStrikeout1 As Elegant.Ui.ToggleButton
    Friend WithEvents btnJustifyLeft1 As Elegant.Ui.ToggleButton
    Friend WithEvents btnJustifyCenter1 As Elegant.Ui.ToggleButton
    Friend WithEvents btnJustifyRight1 As Elegant.Ui.ToggleButton
    Friend WithEvents btnJustifyFull1 As Elegant.Ui.ToggleButton
    Friend WithEvents chkMinutes As CheckBox
    Friend WithEvents Label2 As Label
    Friend WithEvents LineShape2 As PowerPacks.LineShape
    Friend WithEvents lblActiveFonts As Label
End Class
End Namespace
