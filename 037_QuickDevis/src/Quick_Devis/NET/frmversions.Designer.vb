Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVersions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVersions))
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.btnNewProgress = New System.Windows.Forms.Button()
        Me.btnMakeCurrent = New System.Windows.Forms.Button()
        Me.lblText = New System.Windows.Forms.Label()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.btnFreeze = New System.Windows.Forms.Button()
        Me.LblVersion = New System.Windows.Forms.Label()
        Me.btnShow = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MyWorkbookView1 = New MelneRia.MyWorkbookView()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.ShapeContainer1)
        Me.Panel2.Name = "Panel2"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'btnNewProgress
        '
        resources.ApplyResources(Me.btnNewProgress, "btnNewProgress")
        Me.btnNewProgress.Name = "btnNewProgress"
        Me.ToolTip1.SetToolTip(Me.btnNewProgress, resources.GetString("btnNewProgress.ToolTip"))
        Me.btnNewProgress.UseVisualStyleBackColor = True
        '
        'btnMakeCurrent
        '
        resources.ApplyResources(Me.btnMakeCurrent, "btnMakeCurrent")
        Me.btnMakeCurrent.Name = "btnMakeCurrent"
        Me.ToolTip1.SetToolTip(Me.btnMakeCurrent, resources.GetString("btnMakeCurrent.ToolTip"))
        Me.btnMakeCurrent.UseVisualStyleBackColor = True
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
        Me.btnInfo.Id = "47dbf5a3-8775-4796-badc-0dfe6720e511"
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForBackground = False
        Me.btnInfo.UseVisualThemeForForeground = False
        '
        'btnFreeze
        '
        resources.ApplyResources(Me.btnFreeze, "btnFreeze")
        Me.btnFreeze.Name = "btnFreeze"
        Me.ToolTip1.SetToolTip(Me.btnFreeze, resources.GetString("btnFreeze.ToolTip"))
        Me.btnFreeze.UseVisualStyleBackColor = True
        '
        'LblVersion
        '
        resources.ApplyResources(Me.LblVersion, "LblVersion")
        Me.LblVersion.BackColor = System.Drawing.SystemColors.Window
        Me.LblVersion.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblVersion.Name = "LblVersion"
        '
        'btnShow
        '
        resources.ApplyResources(Me.btnShow, "btnShow")
        Me.btnShow.Name = "btnShow"
        Me.ToolTip1.SetToolTip(Me.btnShow, resources.GetString("btnShow.ToolTip"))
        Me.btnShow.UseVisualStyleBackColor = True
        '
        'btnRemove
        '
        resources.ApplyResources(Me.btnRemove, "btnRemove")
        Me.btnRemove.Name = "btnRemove"
        Me.ToolTip1.SetToolTip(Me.btnRemove, resources.GetString("btnRemove.ToolTip"))
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'btnNew
        '
        resources.ApplyResources(Me.btnNew, "btnNew")
        Me.btnNew.Name = "btnNew"
        Me.ToolTip1.SetToolTip(Me.btnNew, resources.GetString("btnNew.ToolTip"))
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 7500
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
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
        'frmVersions
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnNewProgress)
        Me.Controls.Add(Me.btnMakeCurrent)
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.btnInfo)
        Me.Controls.Add(Me.btnFreeze)
        Me.Controls.Add(Me.LblVersion)
        Me.Controls.Add(Me.btnShow)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.MyWorkbookView1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Panel2)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmVersions"
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MyWorkbookView1 As MelneRia.MyWorkbookView
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LblVersion As System.Windows.Forms.Label
    Friend WithEvents btnShow As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnFreeze As System.Windows.Forms.Button
    Friend WithEvents btnInfo As Elegant.Ui.Button
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents btnMakeCurrent As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnNewProgress As System.Windows.Forms.Button

End Class
End Namespace
