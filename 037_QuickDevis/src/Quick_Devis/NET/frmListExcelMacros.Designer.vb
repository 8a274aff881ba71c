Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmListExcelMacros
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmListExcelMacros))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.progTick = New System.Windows.Forms.ProgressBar()
        Me.ButtonRun = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.LstFiles = New System.Windows.Forms.ListView()
        Me.ColumnHeaderName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderPath = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderRootPath = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmNewMacros = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.NewMacroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.InEstimateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadMacroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.EditMacroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RenameMacroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TxtFiles = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape5 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Panel1.SuspendLayout()
        Me.cmNewMacros.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.progTick)
        Me.Panel1.Controls.Add(Me.ButtonRun)
        Me.Panel1.Name = "Panel1"
        '
        'progTick
        '
        resources.ApplyResources(Me.progTick, "progTick")
        Me.progTick.Name = "progTick"
        '
        'ButtonRun
        '
        resources.ApplyResources(Me.ButtonRun, "ButtonRun")
        Me.ButtonRun.Name = "ButtonRun"
        Me.ButtonRun.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        resources.ApplyResources(Me.ButtonCancel, "ButtonCancel")
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'LstFiles
        '
        resources.ApplyResources(Me.LstFiles, "LstFiles")
        Me.LstFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderName, Me.ColumnHeaderPath, Me.ColumnHeaderRootPath})
        Me.LstFiles.ContextMenuStrip = Me.cmNewMacros
        Me.LstFiles.FullRowSelect = True
        Me.LstFiles.HideSelection = False
        Me.LstFiles.LabelEdit = True
        Me.LstFiles.MultiSelect = False
        Me.LstFiles.Name = "LstFiles"
        Me.LstFiles.SmallImageList = Me.ImageList1
        Me.LstFiles.UseCompatibleStateImageBehavior = False
        Me.LstFiles.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderName
        '
        resources.ApplyResources(Me.ColumnHeaderName, "ColumnHeaderName")
        '
        'ColumnHeaderPath
        '
        resources.ApplyResources(Me.ColumnHeaderPath, "ColumnHeaderPath")
        '
        'ColumnHeaderRootPath
        '
        resources.ApplyResources(Me.ColumnHeaderRootPath, "ColumnHeaderRootPath")
        '
        'cmNewMacros
        '
        resources.ApplyResources(Me.cmNewMacros, "cmNewMacros")
        Me.cmNewMacros.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewMacroToolStripMenuItem, Me.ToolStripSeparator2, Me.InEstimateToolStripMenuItem, Me.ExportToolStripMenuItem, Me.LoadMacroToolStripMenuItem, Me.DeleteToolStripMenuItem, Me.ToolStripSeparator1, Me.EditMacroToolStripMenuItem, Me.RenameMacroToolStripMenuItem})
        Me.cmNewMacros.Name = "ContextMenuStrip1"
        '
        'NewMacroToolStripMenuItem
        '
        resources.ApplyResources(Me.NewMacroToolStripMenuItem, "NewMacroToolStripMenuItem")
        Me.NewMacroToolStripMenuItem.Name = "NewMacroToolStripMenuItem"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'InEstimateToolStripMenuItem
        '
        resources.ApplyResources(Me.InEstimateToolStripMenuItem, "InEstimateToolStripMenuItem")
        Me.InEstimateToolStripMenuItem.Name = "InEstimateToolStripMenuItem"
        '
        'ExportToolStripMenuItem
        '
        resources.ApplyResources(Me.ExportToolStripMenuItem, "ExportToolStripMenuItem")
        Me.ExportToolStripMenuItem.Name = "ExportToolStripMenuItem"
        '
        'LoadMacroToolStripMenuItem
        '
        resources.ApplyResources(Me.LoadMacroToolStripMenuItem, "LoadMacroToolStripMenuItem")
        Me.LoadMacroToolStripMenuItem.Name = "LoadMacroToolStripMenuItem"
        '
        'DeleteToolStripMenuItem
        '
        resources.ApplyResources(Me.DeleteToolStripMenuItem, "DeleteToolStripMenuItem")
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'EditMacroToolStripMenuItem
        '
        resources.ApplyResources(Me.EditMacroToolStripMenuItem, "EditMacroToolStripMenuItem")
        Me.EditMacroToolStripMenuItem.Name = "EditMacroToolStripMenuItem"
        '
        'RenameMacroToolStripMenuItem
        '
        Me.RenameMacroToolStripMenuItem.Name = "RenameMacroToolStripMenuItem"
        resources.ApplyResources(Me.RenameMacroToolStripMenuItem, "RenameMacroToolStripMenuItem")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "macros_excel_16.png")
        Me.ImageList1.Images.SetKeyName(1, "macros_excel_Out_16.png")
        Me.ImageList1.Images.SetKeyName(2, "macros_16.png")
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.TxtFiles)
        Me.Panel2.Controls.Add(Me.ShapeContainer1)
        Me.Panel2.Name = "Panel2"
        '
        'TxtFiles
        '
        resources.ApplyResources(Me.TxtFiles, "TxtFiles")
        Me.TxtFiles.ForeColor = System.Drawing.Color.SteelBlue
        Me.TxtFiles.Name = "TxtFiles"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape5})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape5
        '
        resources.ApplyResources(Me.LineShape5, "LineShape5")
        Me.LineShape5.Name = "LineShape5"
        '
        'frmListExcelMacros
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.ButtonCancel
        Me.Controls.Add(Me.LstFiles)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ButtonCancel)
        Me.MinimizeBox = False
        Me.Name = "frmListExcelMacros"
        Me.Panel1.ResumeLayout(False)
        Me.cmNewMacros.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LstFiles As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ColumnHeaderRootPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmNewMacros As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents NewMacroToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InEstimateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadMacroToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RenameMacroToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TxtFiles As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape5 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents ButtonRun As System.Windows.Forms.Button
    Friend WithEvents progTick As System.Windows.Forms.ProgressBar
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents EditMacroToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
