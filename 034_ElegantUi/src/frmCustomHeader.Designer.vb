<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomHeader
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCustomHeader))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsbPage = New System.Windows.Forms.ToolStripButton()
        Me.tsbPages = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbDate = New System.Windows.Forms.ToolStripButton()
        Me.tsbTime = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbPath = New System.Windows.Forms.ToolStripButton()
        Me.tsbFile = New System.Windows.Forms.ToolStripButton()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.cmbFontSize = New System.Windows.Forms.ComboBox()
        Me.cmbFont = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.chkItalic = New System.Windows.Forms.CheckBox()
        Me.chkBold = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtRight = New System.Windows.Forms.TextBox()
        Me.txtCenter = New System.Windows.Forms.TextBox()
        Me.txtLeft = New System.Windows.Forms.TextBox()
        Me.lblText = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblFooter = New System.Windows.Forms.Label()
        Me.tsbScenario = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AllowMerge = False
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.Window
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbPage, Me.tsbPages, Me.ToolStripSeparator1, Me.tsbDate, Me.tsbTime, Me.ToolStripSeparator2, Me.tsbPath, Me.tsbFile, Me.tsbScenario})
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'tsbPage
        '
        resources.ApplyResources(Me.tsbPage, "tsbPage")
        Me.tsbPage.Name = "tsbPage"
        '
        'tsbPages
        '
        resources.ApplyResources(Me.tsbPages, "tsbPages")
        Me.tsbPages.Name = "tsbPages"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'tsbDate
        '
        resources.ApplyResources(Me.tsbDate, "tsbDate")
        Me.tsbDate.Name = "tsbDate"
        '
        'tsbTime
        '
        resources.ApplyResources(Me.tsbTime, "tsbTime")
        Me.tsbTime.Name = "tsbTime"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'tsbPath
        '
        resources.ApplyResources(Me.tsbPath, "tsbPath")
        Me.tsbPath.Name = "tsbPath"
        '
        'tsbFile
        '
        resources.ApplyResources(Me.tsbFile, "tsbFile")
        Me.tsbFile.Name = "tsbFile"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.cmbFontSize)
        Me.TabPage1.Controls.Add(Me.cmbFont)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.chkItalic)
        Me.TabPage1.Controls.Add(Me.chkBold)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.txtRight)
        Me.TabPage1.Controls.Add(Me.txtCenter)
        Me.TabPage1.Controls.Add(Me.txtLeft)
        Me.TabPage1.Controls.Add(Me.lblText)
        Me.TabPage1.Controls.Add(Me.ToolStrip1)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'cmbFontSize
        '
        Me.cmbFontSize.FormattingEnabled = True
        resources.ApplyResources(Me.cmbFontSize, "cmbFontSize")
        Me.cmbFontSize.Name = "cmbFontSize"
        '
        'cmbFont
        '
        Me.cmbFont.FormattingEnabled = True
        resources.ApplyResources(Me.cmbFont, "cmbFont")
        Me.cmbFont.Name = "cmbFont"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'chkItalic
        '
        resources.ApplyResources(Me.chkItalic, "chkItalic")
        Me.chkItalic.Name = "chkItalic"
        Me.chkItalic.UseVisualStyleBackColor = True
        '
        'chkBold
        '
        resources.ApplyResources(Me.chkBold, "chkBold")
        Me.chkBold.Name = "chkBold"
        Me.chkBold.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'txtRight
        '
        resources.ApplyResources(Me.txtRight, "txtRight")
        Me.txtRight.Name = "txtRight"
        '
        'txtCenter
        '
        resources.ApplyResources(Me.txtCenter, "txtCenter")
        Me.txtCenter.Name = "txtCenter"
        '
        'txtLeft
        '
        resources.ApplyResources(Me.txtLeft, "txtLeft")
        Me.txtLeft.Name = "txtLeft"
        '
        'lblText
        '
        resources.ApplyResources(Me.lblText, "lblText")
        Me.lblText.Name = "lblText"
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
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblFooter
        '
        resources.ApplyResources(Me.lblFooter, "lblFooter")
        Me.lblFooter.Name = "lblFooter"
        '
        'tsbScenario
        '
        resources.ApplyResources(Me.tsbScenario, "tsbScenario")
        Me.tsbScenario.Name = "tsbScenario"
        '
        'frmCustomHeader
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.lblFooter)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCustomHeader"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbPage As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPages As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbDate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtRight As System.Windows.Forms.TextBox
    Friend WithEvents txtCenter As System.Windows.Forms.TextBox
    Friend WithEvents txtLeft As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents tsbTime As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPath As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbFile As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmbFontSize As System.Windows.Forms.ComboBox
    Friend WithEvents cmbFont As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkItalic As System.Windows.Forms.CheckBox
    Friend WithEvents chkBold As System.Windows.Forms.CheckBox
    Friend WithEvents lblFooter As System.Windows.Forms.Label
    Friend WithEvents tsbScenario As System.Windows.Forms.ToolStripButton
End Class
