<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUserNames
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUserNames))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblText = New System.Windows.Forms.Label()
        Me.ChkMergingVersion = New Elegant.Ui.CheckBox()
        Me.ChkSourceFile = New Elegant.Ui.CheckBox()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnDeleteAll = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.ChkMergingDate = New Elegant.Ui.CheckBox()
        Me.ChkMergeID = New Elegant.Ui.CheckBox()
        Me.ChkOwner = New Elegant.Ui.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnClearDate = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MyWorkbookView1 = New MelneRia.MyWorkbookView()
        Me.Panel1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lblText)
        Me.Panel1.Controls.Add(Me.ChkMergingVersion)
        Me.Panel1.Controls.Add(Me.ChkSourceFile)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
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
        'ChkMergingVersion
        '
        resources.ApplyResources(Me.ChkMergingVersion, "ChkMergingVersion")
        Me.ChkMergingVersion.BackColor = System.Drawing.SystemColors.Window
        Me.ChkMergingVersion.Id = "f2e2215c-5ebd-47ac-b26a-599ee9c898bb"
        Me.ChkMergingVersion.Name = "ChkMergingVersion"
        Me.ChkMergingVersion.ScreenTip.Caption = resources.GetString("ChkMergingVersion.ScreenTip.Caption")
        Me.ChkMergingVersion.ScreenTip.Text = resources.GetString("ChkMergingVersion.ScreenTip.Text")
        Me.ChkMergingVersion.UseVisualThemeForBackground = False
        Me.ChkMergingVersion.UseVisualThemeForForeground = False
        '
        'ChkSourceFile
        '
        resources.ApplyResources(Me.ChkSourceFile, "ChkSourceFile")
        Me.ChkSourceFile.BackColor = System.Drawing.SystemColors.Window
        Me.ChkSourceFile.Id = "361dec9a-64ee-49a1-8616-25d1aff21130"
        Me.ChkSourceFile.Name = "ChkSourceFile"
        Me.ChkSourceFile.ScreenTip.Caption = resources.GetString("ChkSourceFile.ScreenTip.Caption")
        Me.ChkSourceFile.ScreenTip.Text = resources.GetString("ChkSourceFile.ScreenTip.Text")
        Me.ChkSourceFile.UseVisualThemeForBackground = False
        Me.ChkSourceFile.UseVisualThemeForForeground = False
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1, Me.LineShape2})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.BackColor = System.Drawing.SystemColors.Window
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'btnDeleteAll
        '
        resources.ApplyResources(Me.btnDeleteAll, "btnDeleteAll")
        Me.btnDeleteAll.Name = "btnDeleteAll"
        Me.btnDeleteAll.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        resources.ApplyResources(Me.btnDelete, "btnDelete")
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'ChkMergingDate
        '
        resources.ApplyResources(Me.ChkMergingDate, "ChkMergingDate")
        Me.ChkMergingDate.BackColor = System.Drawing.SystemColors.Window
        Me.ChkMergingDate.Id = "b54690ad-c350-451c-824d-9ceee36db708"
        Me.ChkMergingDate.Name = "ChkMergingDate"
        Me.ChkMergingDate.ScreenTip.Caption = resources.GetString("ChkMergingDate.ScreenTip.Caption")
        Me.ChkMergingDate.ScreenTip.Text = resources.GetString("ChkMergingDate.ScreenTip.Text")
        Me.ChkMergingDate.UseVisualThemeForBackground = False
        Me.ChkMergingDate.UseVisualThemeForForeground = False
        '
        'ChkMergeID
        '
        resources.ApplyResources(Me.ChkMergeID, "ChkMergeID")
        Me.ChkMergeID.BackColor = System.Drawing.SystemColors.Window
        Me.ChkMergeID.DescriptionTextColor = System.Drawing.SystemColors.Window
        Me.ChkMergeID.Id = "31d49ee4-7bd8-4b69-97d5-1525664493b9"
        Me.ChkMergeID.Name = "ChkMergeID"
        Me.ChkMergeID.ScreenTip.Caption = resources.GetString("ChkMergeID.ScreenTip.Caption")
        Me.ChkMergeID.ScreenTip.Text = resources.GetString("ChkMergeID.ScreenTip.Text")
        Me.ChkMergeID.UseVisualThemeForBackground = False
        Me.ChkMergeID.UseVisualThemeForForeground = False
        '
        'ChkOwner
        '
        resources.ApplyResources(Me.ChkOwner, "ChkOwner")
        Me.ChkOwner.BackColor = System.Drawing.SystemColors.Window
        Me.ChkOwner.Id = "fbcb7f5f-87d5-4d08-87d5-9e289afaadbb"
        Me.ChkOwner.Name = "ChkOwner"
        Me.ChkOwner.ScreenTip.Caption = resources.GetString("ChkOwner.ScreenTip.Caption")
        Me.ChkOwner.ScreenTip.Text = resources.GetString("ChkOwner.ScreenTip.Text")
        Me.ChkOwner.UseVisualThemeForBackground = False
        Me.ChkOwner.UseVisualThemeForForeground = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.BackColor = System.Drawing.SystemColors.Window
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'btnInfo
        '
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "81b8f4f5-8659-4834-be64-107757852fe2"
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForBackground = False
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
        'btnClearDate
        '
        resources.ApplyResources(Me.btnClearDate, "btnClearDate")
        Me.btnClearDate.Name = "btnClearDate"
        Me.btnClearDate.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        resources.ApplyResources(Me.CopyToolStripMenuItem, "CopyToolStripMenuItem")
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        resources.ApplyResources(Me.PasteToolStripMenuItem, "PasteToolStripMenuItem")
        '
        'MyWorkbookView1
        '
        Me.MyWorkbookView1.AllowChartExplorer = False
        Me.MyWorkbookView1.AllowRangeExplorer = False
        Me.MyWorkbookView1.AllowShapeExplorer = False
        Me.MyWorkbookView1.AllowWorkbookDesigner = False
        Me.MyWorkbookView1.AllowWorkbookExplorer = False
        resources.ApplyResources(Me.MyWorkbookView1, "MyWorkbookView1")
        Me.MyWorkbookView1.DisplayReference = "$A$1:$G$255"
        Me.MyWorkbookView1.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.MyWorkbookView1.FormulaBar = Nothing
        Me.MyWorkbookView1.Name = "MyWorkbookView1"
        Me.MyWorkbookView1.WorkbookSetState = resources.GetString("MyWorkbookView1.WorkbookSetState")
        '
        'frmUserNames
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnDeleteAll)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnClearDate)
        Me.Controls.Add(Me.ChkMergingDate)
        Me.Controls.Add(Me.ChkMergeID)
        Me.Controls.Add(Me.ChkOwner)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnInfo)
        Me.Controls.Add(Me.MyWorkbookView1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Panel1)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUserNames"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnInfo As Elegant.Ui.Button
    Friend WithEvents ChkSourceFile As Elegant.Ui.CheckBox
    Friend WithEvents ChkMergingDate As Elegant.Ui.CheckBox
    Friend WithEvents ChkMergeID As Elegant.Ui.CheckBox
    Friend WithEvents ChkOwner As Elegant.Ui.CheckBox
    Friend WithEvents MyWorkbookView1 As MelneRia.MyWorkbookView
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents btnDeleteAll As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnClearDate As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents ChkMergingVersion As Elegant.Ui.CheckBox
End Class
