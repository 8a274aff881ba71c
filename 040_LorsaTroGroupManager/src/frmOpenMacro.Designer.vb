<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOpenMacro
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOpenMacro))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LblMacro = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.lstFiles = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuMacros = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EditMacroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CreateMacroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportMacroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportMacroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RunMacroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteMacroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.RenameMacroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.EditUnderVisualStudioToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BtnExport = New System.Windows.Forms.Button()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.BtnDelete = New System.Windows.Forms.Button()
        Me.btnCreate = New System.Windows.Forms.Button()
        Me.btnEdit = New System.Windows.Forms.Button()
        Me.btnRun = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.btnCLose = New System.Windows.Forms.Button()
        Me.btnOpenInVs = New System.Windows.Forms.Button()
        Me.ContextMenuExtenderProvider1 = New Elegant.Ui.ContextMenuExtenderProvider(Me.components)
        Me.BtnVsOptions = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1.SuspendLayout()
        Me.ContextMenuMacros.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.LblMacro)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        Me.Panel1.Name = "Panel1"
        '
        'LblMacro
        '
        resources.ApplyResources(Me.LblMacro, "LblMacro")
        Me.LblMacro.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblMacro.Name = "LblMacro"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape3})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape3
        '
        resources.ApplyResources(Me.LineShape3, "LineShape3")
        Me.LineShape3.Name = "LineShape3"
        '
        'lstFiles
        '
        Me.lstFiles.Activation = System.Windows.Forms.ItemActivation.OneClick
        resources.ApplyResources(Me.lstFiles, "lstFiles")
        Me.lstFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lstFiles.ContextMenuStrip = Me.ContextMenuMacros
        Me.lstFiles.FullRowSelect = True
        Me.lstFiles.HideSelection = False
        Me.lstFiles.Items.AddRange(New System.Windows.Forms.ListViewItem() {CType(resources.GetObject("lstFiles.Items"), System.Windows.Forms.ListViewItem)})
        Me.lstFiles.LabelEdit = True
        Me.lstFiles.MultiSelect = False
        Me.lstFiles.Name = "lstFiles"
        Me.lstFiles.UseCompatibleStateImageBehavior = False
        Me.lstFiles.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'ContextMenuMacros
        '
        resources.ApplyResources(Me.ContextMenuMacros, "ContextMenuMacros")
        Me.ContextMenuMacros.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditMacroToolStripMenuItem, Me.CreateMacroToolStripMenuItem, Me.ImportMacroToolStripMenuItem, Me.ExportMacroToolStripMenuItem, Me.RunMacroToolStripMenuItem, Me.DeleteMacroToolStripMenuItem, Me.ToolStripSeparator3, Me.RenameMacroToolStripMenuItem, Me.ToolStripSeparator1, Me.EditUnderVisualStudioToolStripMenuItem, Me.ToolStripSeparator2, Me.CloseToolStripMenuItem})
        Me.ContextMenuMacros.Name = "ContextMenuMacros"
        '
        'EditMacroToolStripMenuItem
        '
        resources.ApplyResources(Me.EditMacroToolStripMenuItem, "EditMacroToolStripMenuItem")
        Me.EditMacroToolStripMenuItem.Name = "EditMacroToolStripMenuItem"
        '
        'CreateMacroToolStripMenuItem
        '
        resources.ApplyResources(Me.CreateMacroToolStripMenuItem, "CreateMacroToolStripMenuItem")
        Me.CreateMacroToolStripMenuItem.Name = "CreateMacroToolStripMenuItem"
        '
        'ImportMacroToolStripMenuItem
        '
        resources.ApplyResources(Me.ImportMacroToolStripMenuItem, "ImportMacroToolStripMenuItem")
        Me.ImportMacroToolStripMenuItem.Name = "ImportMacroToolStripMenuItem"
        '
        'ExportMacroToolStripMenuItem
        '
        resources.ApplyResources(Me.ExportMacroToolStripMenuItem, "ExportMacroToolStripMenuItem")
        Me.ExportMacroToolStripMenuItem.Name = "ExportMacroToolStripMenuItem"
        '
        'RunMacroToolStripMenuItem
        '
        resources.ApplyResources(Me.RunMacroToolStripMenuItem, "RunMacroToolStripMenuItem")
        Me.RunMacroToolStripMenuItem.Name = "RunMacroToolStripMenuItem"
        '
        'DeleteMacroToolStripMenuItem
        '
        resources.ApplyResources(Me.DeleteMacroToolStripMenuItem, "DeleteMacroToolStripMenuItem")
        Me.DeleteMacroToolStripMenuItem.Name = "DeleteMacroToolStripMenuItem"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'RenameMacroToolStripMenuItem
        '
        Me.RenameMacroToolStripMenuItem.Name = "RenameMacroToolStripMenuItem"
        resources.ApplyResources(Me.RenameMacroToolStripMenuItem, "RenameMacroToolStripMenuItem")
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'EditUnderVisualStudioToolStripMenuItem
        '
        resources.ApplyResources(Me.EditUnderVisualStudioToolStripMenuItem, "EditUnderVisualStudioToolStripMenuItem")
        Me.EditUnderVisualStudioToolStripMenuItem.Name = "EditUnderVisualStudioToolStripMenuItem"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        resources.ApplyResources(Me.CloseToolStripMenuItem, "CloseToolStripMenuItem")
        '
        'Panel3
        '
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.BackColor = System.Drawing.SystemColors.Control
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Controls.Add(Me.BtnExport)
        Me.Panel3.Controls.Add(Me.btnImport)
        Me.Panel3.Controls.Add(Me.BtnDelete)
        Me.Panel3.Controls.Add(Me.btnCreate)
        Me.Panel3.Controls.Add(Me.btnEdit)
        Me.Panel3.Controls.Add(Me.btnRun)
        Me.Panel3.Name = "Panel3"
        '
        'BtnExport
        '
        resources.ApplyResources(Me.BtnExport, "BtnExport")
        Me.BtnExport.Name = "BtnExport"
        Me.BtnExport.UseVisualStyleBackColor = True
        '
        'btnImport
        '
        resources.ApplyResources(Me.btnImport, "btnImport")
        Me.btnImport.Name = "btnImport"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'BtnDelete
        '
        resources.ApplyResources(Me.BtnDelete, "BtnDelete")
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.UseVisualStyleBackColor = True
        '
        'btnCreate
        '
        resources.ApplyResources(Me.btnCreate, "btnCreate")
        Me.btnCreate.Name = "btnCreate"
        Me.btnCreate.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        resources.ApplyResources(Me.btnEdit, "btnEdit")
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'btnRun
        '
        resources.ApplyResources(Me.btnRun, "btnRun")
        Me.btnRun.Name = "btnRun"
        Me.btnRun.UseVisualStyleBackColor = True
        '
        'btnCLose
        '
        resources.ApplyResources(Me.btnCLose, "btnCLose")
        Me.btnCLose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCLose.Name = "btnCLose"
        Me.btnCLose.UseVisualStyleBackColor = True
        '
        'btnOpenInVs
        '
        resources.ApplyResources(Me.btnOpenInVs, "btnOpenInVs")
        Me.btnOpenInVs.Name = "btnOpenInVs"
        Me.btnOpenInVs.UseVisualStyleBackColor = True
        '
        'BtnVsOptions
        '
        resources.ApplyResources(Me.BtnVsOptions, "BtnVsOptions")
        Me.BtnVsOptions.Name = "BtnVsOptions"
        Me.ToolTip1.SetToolTip(Me.BtnVsOptions, resources.GetString("BtnVsOptions.ToolTip"))
        Me.BtnVsOptions.UseVisualStyleBackColor = True
        '
        'frmOpenMacro
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCLose
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.BtnVsOptions)
        Me.Controls.Add(Me.btnOpenInVs)
        Me.Controls.Add(Me.lstFiles)
        Me.Controls.Add(Me.btnCLose)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOpenMacro"
        Me.ShowInTaskbar = False
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ContextMenuMacros.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LblMacro As System.Windows.Forms.Label
    Friend WithEvents lstFiles As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents btnCLose As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnCreate As System.Windows.Forms.Button
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnRun As System.Windows.Forms.Button
    Friend WithEvents BtnDelete As System.Windows.Forms.Button
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents BtnExport As System.Windows.Forms.Button
    Friend WithEvents btnOpenInVs As System.Windows.Forms.Button
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents ContextMenuMacros As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EditMacroToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CreateMacroToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportMacroToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportMacroToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RunMacroToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteMacroToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EditUnderVisualStudioToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuExtenderProvider1 As Elegant.Ui.ContextMenuExtenderProvider
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RenameMacroToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BtnVsOptions As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
