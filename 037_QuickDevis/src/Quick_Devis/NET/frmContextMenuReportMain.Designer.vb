Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmContextMenuReportMain
  Inherits System.Windows.Forms.Form

  'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

  'Requise par le Concepteur Windows Form
  Private components As System.ComponentModel.IContainer

  'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
  'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
  'Ne la modifiez pas à l'aide de l'éditeur de code.
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmContextMenuReportMain))
    Me.ContextMenuHeader = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.PasteNameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.NameManagerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
    Me.InsertPagebreakToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.RemovePagebreakToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.RemoveAllPageBreaksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.ContextMenuHeader.SuspendLayout()
    Me.SuspendLayout()
    '
    'ContextMenuHeader
    '
    resources.ApplyResources(Me.ContextMenuHeader, "ContextMenuHeader")
    Me.ContextMenuHeader.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PasteNameToolStripMenuItem, Me.NameManagerToolStripMenuItem, Me.ToolStripSeparator2, Me.InsertPagebreakToolStripMenuItem, Me.RemovePagebreakToolStripMenuItem, Me.RemoveAllPageBreaksToolStripMenuItem})
    Me.ContextMenuHeader.Name = "ContextMenuHeader"
    '
    'PasteNameToolStripMenuItem
    '
    resources.ApplyResources(Me.PasteNameToolStripMenuItem, "PasteNameToolStripMenuItem")
    Me.PasteNameToolStripMenuItem.Name = "PasteNameToolStripMenuItem"
    '
    'NameManagerToolStripMenuItem
    '
    resources.ApplyResources(Me.NameManagerToolStripMenuItem, "NameManagerToolStripMenuItem")
    Me.NameManagerToolStripMenuItem.Name = "NameManagerToolStripMenuItem"
    '
    'ToolStripSeparator2
    '
    Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
    resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
    '
    'InsertPagebreakToolStripMenuItem
    '
    resources.ApplyResources(Me.InsertPagebreakToolStripMenuItem, "InsertPagebreakToolStripMenuItem")
    Me.InsertPagebreakToolStripMenuItem.Name = "InsertPagebreakToolStripMenuItem"
    '
    'RemovePagebreakToolStripMenuItem
    '
    resources.ApplyResources(Me.RemovePagebreakToolStripMenuItem, "RemovePagebreakToolStripMenuItem")
    Me.RemovePagebreakToolStripMenuItem.Name = "RemovePagebreakToolStripMenuItem"
    '
    'RemoveAllPageBreaksToolStripMenuItem
    '
    resources.ApplyResources(Me.RemoveAllPageBreaksToolStripMenuItem, "RemoveAllPageBreaksToolStripMenuItem")
    Me.RemoveAllPageBreaksToolStripMenuItem.Name = "RemoveAllPageBreaksToolStripMenuItem"
    '
    'frmContextMenuReportMain
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    resources.ApplyResources(Me, "$this")
    Me.Name = "frmContextMenuReportMain"
    Me.ContextMenuHeader.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents ContextMenuHeader As ContextMenuStrip
  Friend WithEvents NameManagerToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
  Friend WithEvents InsertPagebreakToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents RemovePagebreakToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents RemoveAllPageBreaksToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents PasteNameToolStripMenuItem As ToolStripMenuItem
End Class
End Namespace
