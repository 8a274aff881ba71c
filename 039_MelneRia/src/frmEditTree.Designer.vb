Option Explicit On
Option Infer Off

<Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
Partial Class frmEditTree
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditTree))
        Me.tlp = New System.Windows.Forms.TableLayoutPanel()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.gbTreeStructureBound = New System.Windows.Forms.GroupBox()
        Me.chkHideCode = New System.Windows.Forms.CheckBox()
        Me.rbManufacturer = New System.Windows.Forms.RadioButton()
        Me.rbUserField = New System.Windows.Forms.RadioButton()
        Me.rbFamily = New System.Windows.Forms.RadioButton()
        Me.rbReference = New System.Windows.Forms.RadioButton()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MultilanguageEditorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.rbArticleName = New System.Windows.Forms.RadioButton()
        Me.tlp.SuspendLayout()
        Me.gbTreeStructureBound.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlp
        '
        resources.ApplyResources(Me.tlp, "tlp")
        Me.tlp.Controls.Add(Me.btnOk, 0, 0)
        Me.tlp.Controls.Add(Me.gbTreeStructureBound, 2, 0)
        Me.tlp.Controls.Add(Me.btnCancel, 0, 1)
        Me.tlp.Controls.Add(Me.btnImport, 1, 1)
        Me.tlp.Controls.Add(Me.btnExport, 1, 0)
        Me.tlp.Name = "tlp"
        '
        'btnOk
        '
        resources.ApplyResources(Me.btnOk, "btnOk")
        Me.btnOk.Name = "btnOk"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'gbTreeStructureBound
        '
        Me.gbTreeStructureBound.Controls.Add(Me.rbArticleName)
        Me.gbTreeStructureBound.Controls.Add(Me.chkHideCode)
        Me.gbTreeStructureBound.Controls.Add(Me.rbManufacturer)
        Me.gbTreeStructureBound.Controls.Add(Me.rbUserField)
        Me.gbTreeStructureBound.Controls.Add(Me.rbFamily)
        Me.gbTreeStructureBound.Controls.Add(Me.rbReference)
        resources.ApplyResources(Me.gbTreeStructureBound, "gbTreeStructureBound")
        Me.gbTreeStructureBound.Name = "gbTreeStructureBound"
        Me.tlp.SetRowSpan(Me.gbTreeStructureBound, 2)
        Me.gbTreeStructureBound.TabStop = False
        '
        'chkHideCode
        '
        resources.ApplyResources(Me.chkHideCode, "chkHideCode")
        Me.chkHideCode.Name = "chkHideCode"
        Me.chkHideCode.UseVisualStyleBackColor = True
        '
        'rbManufacturer
        '
        resources.ApplyResources(Me.rbManufacturer, "rbManufacturer")
        Me.rbManufacturer.Name = "rbManufacturer"
        Me.rbManufacturer.TabStop = True
        Me.rbManufacturer.UseVisualStyleBackColor = True
        '
        'rbUserField
        '
        resources.ApplyResources(Me.rbUserField, "rbUserField")
        Me.rbUserField.Name = "rbUserField"
        Me.rbUserField.TabStop = True
        Me.rbUserField.UseVisualStyleBackColor = True
        '
        'rbFamily
        '
        resources.ApplyResources(Me.rbFamily, "rbFamily")
        Me.rbFamily.Name = "rbFamily"
        Me.rbFamily.TabStop = True
        Me.rbFamily.UseVisualStyleBackColor = True
        '
        'rbReference
        '
        resources.ApplyResources(Me.rbReference, "rbReference")
        Me.rbReference.Name = "rbReference"
        Me.rbReference.TabStop = True
        Me.rbReference.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnImport
        '
        resources.ApplyResources(Me.btnImport, "btnImport")
        Me.btnImport.Name = "btnImport"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'btnExport
        '
        resources.ApplyResources(Me.btnExport, "btnExport")
        Me.btnExport.Name = "btnExport"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MultilanguageEditorToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'MultilanguageEditorToolStripMenuItem
        '
        Me.MultilanguageEditorToolStripMenuItem.Name = "MultilanguageEditorToolStripMenuItem"
        resources.ApplyResources(Me.MultilanguageEditorToolStripMenuItem, "MultilanguageEditorToolStripMenuItem")
        '
        'rbArticleName
        '
        resources.ApplyResources(Me.rbArticleName, "rbArticleName")
        Me.rbArticleName.Name = "rbArticleName"
        Me.rbArticleName.TabStop = True
        Me.rbArticleName.UseVisualStyleBackColor = True
        '
        'frmEditTree
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.tlp)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEditTree"
        Me.tlp.ResumeLayout(False)
        Me.tlp.PerformLayout()
        Me.gbTreeStructureBound.ResumeLayout(False)
        Me.gbTreeStructureBound.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlp As TableLayoutPanel
    Friend WithEvents btnOk As Button
    Friend WithEvents btnExport As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnImport As Button
    Friend WithEvents gbTreeStructureBound As GroupBox
    Friend WithEvents rbManufacturer As RadioButton
    Friend WithEvents rbUserField As RadioButton
    Friend WithEvents rbFamily As RadioButton
    Friend WithEvents rbReference As RadioButton
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents MultilanguageEditorToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents chkHideCode As CheckBox
    Friend WithEvents rbArticleName As RadioButton
End Class
