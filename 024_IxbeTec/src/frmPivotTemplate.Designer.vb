Imports System.ComponentModel
Imports DevExpress.PivotGrid
Imports DevExpress.XtraPivotGrid
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPivotTemplate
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPivotTemplate))
        Me.btnInfo2 = New Elegant.Ui.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.btnAddMaster = New System.Windows.Forms.Button()
        Me.txtMasterEstimate = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblText2 = New System.Windows.Forms.Label()
        Me.lblText = New System.Windows.Forms.Label()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnSaveAs = New System.Windows.Forms.Button()
        Me.btnDefault = New System.Windows.Forms.Button()
        Me.btnUncheck = New System.Windows.Forms.Button()
        Me.btnSynchronize = New System.Windows.Forms.Button()
        Me.wbView = New MelneRia.MyWorkbookView()
        Me.SuspendLayout()
        '
        'btnInfo2
        '
        Me.btnInfo2.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo2.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo2.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo2.Id = "18073cf0-3382-4e22-ac9e-eb710f25d492"
        resources.ApplyResources(Me.btnInfo2, "btnInfo2")
        Me.btnInfo2.Name = "btnInfo2"
        Me.btnInfo2.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo2.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo2.UseVisualThemeForForeground = False
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label3.Name = "Label3"
        '
        'btnInfo
        '
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "fa33f09b-c323-427d-9697-7e861bf3ccc4"
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForForeground = False
        '
        'btnAddMaster
        '
        resources.ApplyResources(Me.btnAddMaster, "btnAddMaster")
        Me.btnAddMaster.Name = "btnAddMaster"
        Me.btnAddMaster.UseVisualStyleBackColor = True
        '
        'txtMasterEstimate
        '
        resources.ApplyResources(Me.txtMasterEstimate, "txtMasterEstimate")
        Me.txtMasterEstimate.Name = "txtMasterEstimate"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'lblText2
        '
        resources.ApplyResources(Me.lblText2, "lblText2")
        Me.lblText2.BackColor = System.Drawing.SystemColors.Info
        Me.lblText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText2.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText2.Name = "lblText2"
        '
        'lblText
        '
        resources.ApplyResources(Me.lblText, "lblText")
        Me.lblText.BackColor = System.Drawing.SystemColors.Info
        Me.lblText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText.Name = "lblText"
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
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
        Me.LineShape2.Cursor = System.Windows.Forms.Cursors.Default
        Me.LineShape2.Name = "LineShape1"
        '
        'btnSave
        '
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.Name = "btnSave"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnSaveAs
        '
        resources.ApplyResources(Me.btnSaveAs, "btnSaveAs")
        Me.btnSaveAs.Name = "btnSaveAs"
        Me.btnSaveAs.UseVisualStyleBackColor = True
        '
        'btnDefault
        '
        resources.ApplyResources(Me.btnDefault, "btnDefault")
        Me.btnDefault.Name = "btnDefault"
        Me.btnDefault.UseVisualStyleBackColor = True
        '
        'btnUncheck
        '
        resources.ApplyResources(Me.btnUncheck, "btnUncheck")
        Me.btnUncheck.Name = "btnUncheck"
        Me.btnUncheck.UseVisualStyleBackColor = True
        '
        'btnSynchronize
        '
        resources.ApplyResources(Me.btnSynchronize, "btnSynchronize")
        Me.btnSynchronize.Name = "btnSynchronize"
        Me.btnSynchronize.UseVisualStyleBackColor = True
        '
        'wbView
        '
        Me.wbView.AllowChartExplorer = False
        Me.wbView.AllowEditCommands = False
        Me.wbView.AllowRangeExplorer = False
        Me.wbView.AllowShapeExplorer = False
        Me.wbView.AllowWorkbookDesigner = False
        Me.wbView.AllowWorkbookExplorer = False
        Me.wbView.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbView.FormulaBar = Nothing
        resources.ApplyResources(Me.wbView, "wbView")
        Me.wbView.Name = "wbView"
        Me.wbView.WorkbookSetState = resources.GetString("wbView.WorkbookSetState")
        '
        'frmPivotTemplate
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.btnSynchronize)
        Me.Controls.Add(Me.btnUncheck)
        Me.Controls.Add(Me.btnDefault)
        Me.Controls.Add(Me.wbView)
        Me.Controls.Add(Me.btnSaveAs)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.lblText2)
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.btnInfo2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnInfo)
        Me.Controls.Add(Me.btnAddMaster)
        Me.Controls.Add(Me.txtMasterEstimate)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPivotTemplate"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnInfo2 As Elegant.Ui.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnInfo As Elegant.Ui.Button
    Friend WithEvents btnAddMaster As System.Windows.Forms.Button
    Friend WithEvents txtMasterEstimate As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblText2 As Label
    Friend WithEvents lblText As Label
    Friend WithEvents LineShape1 As PowerPacks.LineShape
    Friend WithEvents ShapeContainer1 As PowerPacks.ShapeContainer
    Friend WithEvents LineShape2 As PowerPacks.LineShape
    Friend WithEvents btnSave As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents btnSaveAs As Button
    Friend WithEvents wbView As MelneRia.MyWorkbookView
    Friend WithEvents btnDefault As Button
    Friend WithEvents btnUncheck As Button
    Friend WithEvents btnSynchronize As Button
End Class
