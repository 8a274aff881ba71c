<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNameManager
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNameManager))
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnEdit = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.cmbFilter = New Elegant.Ui.ComboBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip()
        Me.NewVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LblVersion = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.lblText = New System.Windows.Forms.Label()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.gridView = New MelneRia.MyWorkbookView()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnNew
        '
        resources.ApplyResources(Me.btnNew, "btnNew")
        Me.btnNew.Name = "btnNew"
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        resources.ApplyResources(Me.btnEdit, "btnEdit")
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        resources.ApplyResources(Me.btnDelete, "btnDelete")
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnAdd
        '
        resources.ApplyResources(Me.btnAdd, "btnAdd")
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'cmbFilter
        '
        Me.cmbFilter.BackColor = System.Drawing.SystemColors.Window
        Me.cmbFilter.BannerTextColor = System.Drawing.SystemColors.WindowText
        Me.cmbFilter.DropDownHeight = 130
        Me.cmbFilter.DropDownWidth = 130
        Me.cmbFilter.Editable = False
        Me.cmbFilter.FormattingEnabled = False
        Me.cmbFilter.Id = "30007370-8406-4c45-a140-bacca7b3d14e"
        resources.ApplyResources(Me.cmbFilter, "cmbFilter")
        Me.cmbFilter.Name = "cmbFilter"
        Me.cmbFilter.TextEditorWidth = 192
        Me.cmbFilter.UseVisualThemeForBackground = False
        Me.cmbFilter.UseVisualThemeForForeground = False
        '
        'ContextMenuStrip1
        '
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewVariableToolStripMenuItem, Me.EditVariableToolStripMenuItem, Me.DeleteVariableToolStripMenuItem, Me.AddVariableToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        '
        'NewVariableToolStripMenuItem
        '
        Me.NewVariableToolStripMenuItem.Name = "NewVariableToolStripMenuItem"
        resources.ApplyResources(Me.NewVariableToolStripMenuItem, "NewVariableToolStripMenuItem")
        '
        'EditVariableToolStripMenuItem
        '
        Me.EditVariableToolStripMenuItem.Name = "EditVariableToolStripMenuItem"
        resources.ApplyResources(Me.EditVariableToolStripMenuItem, "EditVariableToolStripMenuItem")
        '
        'DeleteVariableToolStripMenuItem
        '
        Me.DeleteVariableToolStripMenuItem.Name = "DeleteVariableToolStripMenuItem"
        resources.ApplyResources(Me.DeleteVariableToolStripMenuItem, "DeleteVariableToolStripMenuItem")
        '
        'AddVariableToolStripMenuItem
        '
        Me.AddVariableToolStripMenuItem.Name = "AddVariableToolStripMenuItem"
        resources.ApplyResources(Me.AddVariableToolStripMenuItem, "AddVariableToolStripMenuItem")
        '
        'LblVersion
        '
        resources.ApplyResources(Me.LblVersion, "LblVersion")
        Me.LblVersion.BackColor = System.Drawing.SystemColors.Window
        Me.LblVersion.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblVersion.Name = "LblVersion"
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.ShapeContainer2)
        Me.Panel1.Name = "Panel1"
        '
        'ShapeContainer2
        '
        resources.ApplyResources(Me.ShapeContainer2, "ShapeContainer2")
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1})
        Me.ShapeContainer2.TabStop = False
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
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
        Me.btnInfo.Id = "44785372-6435-495a-a356-1ada03e52415"
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForForeground = False
        '
        'gridView
        '
        Me.gridView.AllowChartExplorer = False
        Me.gridView.AllowEditCommands = False
        Me.gridView.AllowRangeExplorer = False
        Me.gridView.AllowShapeExplorer = False
        Me.gridView.AllowWorkbookDesigner = False
        Me.gridView.AllowWorkbookExplorer = False
        resources.ApplyResources(Me.gridView, "gridView")
        Me.gridView.ContextMenuStrip = Me.ContextMenuStrip1
        Me.gridView.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.gridView.FormulaBar = Nothing
        Me.gridView.Name = "gridView"
        Me.gridView.WorkbookSetState = resources.GetString("gridView.WorkbookSetState")
        '
        'frmNameManager
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.btnEdit)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.LblVersion)
        Me.Controls.Add(Me.gridView)
        Me.Controls.Add(Me.cmbFilter)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnInfo)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNameManager"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnNew As Button
    Friend WithEvents btnEdit As Button
    Friend WithEvents btnDelete As Button
    Friend WithEvents gridView As MyWorkbookView
    Friend WithEvents Label1 As Label
    Friend WithEvents btnClose As Button
    Friend WithEvents btnAdd As Button
    Friend WithEvents cmbFilter As Elegant.Ui.ComboBox
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents NewVariableToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EditVariableToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteVariableToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AddVariableToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LblVersion As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents lblText As Label
    Friend WithEvents btnInfo As Elegant.Ui.Button
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
End Class
