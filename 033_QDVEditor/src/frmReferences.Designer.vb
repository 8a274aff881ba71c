<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmReferences
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReferences))
        Me.TxtFiles = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.CheckedListBox1 = New System.Windows.Forms.CheckedListBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.CheckedListBox2 = New System.Windows.Forms.CheckedListBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.CheckedListBox3 = New System.Windows.Forms.CheckedListBox()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape5 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.NewMacroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.InEstimateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadMacroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.EditMacroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RenameMacroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmNewMacros = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Panel2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.cmNewMacros.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxtFiles
        '
        resources.ApplyResources(Me.TxtFiles, "TxtFiles")
        Me.TxtFiles.ForeColor = System.Drawing.Color.SteelBlue
        Me.TxtFiles.Name = "TxtFiles"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.TabControl1)
        Me.Panel2.Controls.Add(Me.TxtFiles)
        Me.Panel2.Controls.Add(Me.ShapeContainer1)
        Me.Panel2.Controls.Add(Me.Label1)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.CheckedListBox1)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'CheckedListBox1
        '
        resources.ApplyResources(Me.CheckedListBox1, "CheckedListBox1")
        Me.CheckedListBox1.FormattingEnabled = True
        Me.CheckedListBox1.Name = "CheckedListBox1"
        Me.CheckedListBox1.Sorted = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.CheckedListBox2)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'CheckedListBox2
        '
        resources.ApplyResources(Me.CheckedListBox2, "CheckedListBox2")
        Me.CheckedListBox2.FormattingEnabled = True
        Me.CheckedListBox2.Name = "CheckedListBox2"
        Me.CheckedListBox2.Sorted = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.CheckedListBox3)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'CheckedListBox3
        '
        resources.ApplyResources(Me.CheckedListBox3, "CheckedListBox3")
        Me.CheckedListBox3.FormattingEnabled = True
        Me.CheckedListBox3.Name = "CheckedListBox3"
        Me.CheckedListBox3.Sorted = True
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
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "macros_excel_16.png")
        Me.ImageList1.Images.SetKeyName(1, "macros_excel_Out_16.png")
        Me.ImageList1.Images.SetKeyName(2, "macros_16.png")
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
        'cmNewMacros
        '
        resources.ApplyResources(Me.cmNewMacros, "cmNewMacros")
        Me.cmNewMacros.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewMacroToolStripMenuItem, Me.ToolStripSeparator2, Me.InEstimateToolStripMenuItem, Me.ExportToolStripMenuItem, Me.LoadMacroToolStripMenuItem, Me.DeleteToolStripMenuItem, Me.ToolStripSeparator1, Me.EditMacroToolStripMenuItem, Me.RenameMacroToolStripMenuItem})
        Me.cmNewMacros.Name = "ContextMenuStrip1"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.ButtonCancel, "ButtonCancel")
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        resources.ApplyResources(Me.ButtonOK, "ButtonOK")
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        '
        'frmReferences
        '
        Me.AcceptButton = Me.ButtonOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.ButtonCancel
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MinimizeBox = False
        Me.Name = "frmReferences"
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.cmNewMacros.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TxtFiles As Label
    Friend WithEvents Panel2 As Panel
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents NewMacroToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents InEstimateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ExportToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LoadMacroToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents EditMacroToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RenameMacroToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents cmNewMacros As ContextMenuStrip
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents CheckedListBox1 As CheckedListBox
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents CheckedListBox2 As CheckedListBox
    Friend WithEvents ButtonCancel As Button
    Friend WithEvents ButtonOK As Button
    Friend WithEvents Timer1 As Timer
    Friend WithEvents Label1 As Label
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents CheckedListBox3 As CheckedListBox
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape5 As Microsoft.VisualBasic.PowerPacks.LineShape
End Class
