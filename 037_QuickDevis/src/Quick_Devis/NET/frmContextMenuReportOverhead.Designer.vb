Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmContextMenuReportOverhead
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmContextMenuReportOverhead))
        Me.ContextMenuHeader = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PasteSpecialToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EraseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.DefineNameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PasteNameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NameManagerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.InsertRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.SheetsFromOverheadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.EditUnderMicrosoftExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SetPrintAreaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ClearPrintAreaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.ContextMenuHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuHeader
        '
        resources.ApplyResources(Me.ContextMenuHeader, "ContextMenuHeader")
        Me.ContextMenuHeader.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CutToolStripMenuItem, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.PasteSpecialToolStripMenuItem, Me.EraseToolStripMenuItem, Me.ToolStripSeparator1, Me.DefineNameToolStripMenuItem, Me.PasteNameToolStripMenuItem, Me.NameManagerToolStripMenuItem, Me.ToolStripSeparator2, Me.InsertRowsToolStripMenuItem, Me.DeleteRowsToolStripMenuItem, Me.ToolStripSeparator5, Me.SetPrintAreaToolStripMenuItem, Me.ClearPrintAreaToolStripMenuItem, Me.ToolStripSeparator3, Me.SheetsFromOverheadToolStripMenuItem, Me.ToolStripSeparator4, Me.EditUnderMicrosoftExcelToolStripMenuItem})
        Me.ContextMenuHeader.Name = "ContextMenuHeader"
        '
        'CutToolStripMenuItem
        '
        resources.ApplyResources(Me.CutToolStripMenuItem, "CutToolStripMenuItem")
        Me.CutToolStripMenuItem.Name = "CutToolStripMenuItem"
        '
        'CopyToolStripMenuItem
        '
        resources.ApplyResources(Me.CopyToolStripMenuItem, "CopyToolStripMenuItem")
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        '
        'PasteToolStripMenuItem
        '
        resources.ApplyResources(Me.PasteToolStripMenuItem, "PasteToolStripMenuItem")
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        '
        'PasteSpecialToolStripMenuItem
        '
        resources.ApplyResources(Me.PasteSpecialToolStripMenuItem, "PasteSpecialToolStripMenuItem")
        Me.PasteSpecialToolStripMenuItem.Name = "PasteSpecialToolStripMenuItem"
        '
        'EraseToolStripMenuItem
        '
        resources.ApplyResources(Me.EraseToolStripMenuItem, "EraseToolStripMenuItem")
        Me.EraseToolStripMenuItem.Name = "EraseToolStripMenuItem"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'DefineNameToolStripMenuItem
        '
        resources.ApplyResources(Me.DefineNameToolStripMenuItem, "DefineNameToolStripMenuItem")
        Me.DefineNameToolStripMenuItem.Name = "DefineNameToolStripMenuItem"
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
        'InsertRowsToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertRowsToolStripMenuItem, "InsertRowsToolStripMenuItem")
        Me.InsertRowsToolStripMenuItem.Name = "InsertRowsToolStripMenuItem"
        '
        'DeleteRowsToolStripMenuItem
        '
        resources.ApplyResources(Me.DeleteRowsToolStripMenuItem, "DeleteRowsToolStripMenuItem")
        Me.DeleteRowsToolStripMenuItem.Name = "DeleteRowsToolStripMenuItem"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'SheetsFromOverheadToolStripMenuItem
        '
        resources.ApplyResources(Me.SheetsFromOverheadToolStripMenuItem, "SheetsFromOverheadToolStripMenuItem")
        Me.SheetsFromOverheadToolStripMenuItem.Name = "SheetsFromOverheadToolStripMenuItem"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'EditUnderMicrosoftExcelToolStripMenuItem
        '
        resources.ApplyResources(Me.EditUnderMicrosoftExcelToolStripMenuItem, "EditUnderMicrosoftExcelToolStripMenuItem")
        Me.EditUnderMicrosoftExcelToolStripMenuItem.Name = "EditUnderMicrosoftExcelToolStripMenuItem"
        '
        'SetPrintAreaToolStripMenuItem
        '
        Me.SetPrintAreaToolStripMenuItem.Name = "SetPrintAreaToolStripMenuItem"
        resources.ApplyResources(Me.SetPrintAreaToolStripMenuItem, "SetPrintAreaToolStripMenuItem")
        '
        'ClearPrintAreaToolStripMenuItem
        '
        Me.ClearPrintAreaToolStripMenuItem.Name = "ClearPrintAreaToolStripMenuItem"
        resources.ApplyResources(Me.ClearPrintAreaToolStripMenuItem, "ClearPrintAreaToolStripMenuItem")
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        resources.ApplyResources(Me.ToolStripSeparator5, "ToolStripSeparator5")
        '
        'frmContextMenuReportOverhead
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Name = "frmContextMenuReportOverhead"
        Me.ContextMenuHeader.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ContextMenuHeader As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteSpecialToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EraseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DefineNameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteNameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NameManagerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents InsertRowsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteRowsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EditUnderMicrosoftExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SheetsFromOverheadToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SetPrintAreaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearPrintAreaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
