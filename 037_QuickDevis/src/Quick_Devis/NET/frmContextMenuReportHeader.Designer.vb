Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmContextMenuReportHeader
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmContextMenuReportHeader))
        Me.ContextMenuHeader = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PropertiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.CutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteSpecialToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EraseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.DefineNameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteNameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NameManagerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertPagebreakToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemovePagebreakToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveAllPageBreaksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.MarkRowAsHeaderRow1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MarkRowAsHeaderRow2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.EditUnderMicrosoftExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MarkRowToReceiveMnemonicsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuHeader
        '
        resources.ApplyResources(Me.ContextMenuHeader, "ContextMenuHeader")
        Me.ContextMenuHeader.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PropertiesToolStripMenuItem, Me.ToolStripSeparator5, Me.CutToolStripMenuItem, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.PasteSpecialToolStripMenuItem, Me.EraseToolStripMenuItem, Me.ToolStripSeparator1, Me.DefineNameToolStripMenuItem, Me.PasteNameToolStripMenuItem, Me.NameManagerToolStripMenuItem, Me.ToolStripSeparator2, Me.InsertRowsToolStripMenuItem, Me.DeleteRowsToolStripMenuItem, Me.ToolStripSeparator3, Me.InsertPagebreakToolStripMenuItem, Me.RemovePagebreakToolStripMenuItem, Me.RemoveAllPageBreaksToolStripMenuItem, Me.ToolStripSeparator6, Me.MarkRowAsHeaderRow1ToolStripMenuItem, Me.MarkRowAsHeaderRow2ToolStripMenuItem, Me.MarkRowToReceiveMnemonicsToolStripMenuItem, Me.ToolStripSeparator4, Me.EditUnderMicrosoftExcelToolStripMenuItem})
        Me.ContextMenuHeader.Name = "ContextMenuHeader"
        '
        'PropertiesToolStripMenuItem
        '
        resources.ApplyResources(Me.PropertiesToolStripMenuItem, "PropertiesToolStripMenuItem")
        Me.PropertiesToolStripMenuItem.Name = "PropertiesToolStripMenuItem"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        resources.ApplyResources(Me.ToolStripSeparator5, "ToolStripSeparator5")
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
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        resources.ApplyResources(Me.ToolStripSeparator6, "ToolStripSeparator6")
        '
        'MarkRowAsHeaderRow1ToolStripMenuItem
        '
        Me.MarkRowAsHeaderRow1ToolStripMenuItem.Name = "MarkRowAsHeaderRow1ToolStripMenuItem"
        resources.ApplyResources(Me.MarkRowAsHeaderRow1ToolStripMenuItem, "MarkRowAsHeaderRow1ToolStripMenuItem")
        '
        'MarkRowAsHeaderRow2ToolStripMenuItem
        '
        Me.MarkRowAsHeaderRow2ToolStripMenuItem.Name = "MarkRowAsHeaderRow2ToolStripMenuItem"
        resources.ApplyResources(Me.MarkRowAsHeaderRow2ToolStripMenuItem, "MarkRowAsHeaderRow2ToolStripMenuItem")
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
        'MarkRowToReceiveMnemonicsToolStripMenuItem
        '
        Me.MarkRowToReceiveMnemonicsToolStripMenuItem.Name = "MarkRowToReceiveMnemonicsToolStripMenuItem"
        resources.ApplyResources(Me.MarkRowToReceiveMnemonicsToolStripMenuItem, "MarkRowToReceiveMnemonicsToolStripMenuItem")
        '
        'frmContextMenuReportHeader
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Name = "frmContextMenuReportHeader"
        Me.ContextMenuHeader.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ContextMenuHeader As ContextMenuStrip
    Friend WithEvents CutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PasteSpecialToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EraseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents DefineNameToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PasteNameToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NameManagerToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents InsertRowsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteRowsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents InsertPagebreakToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RemovePagebreakToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RemoveAllPageBreaksToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents EditUnderMicrosoftExcelToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PropertiesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Friend WithEvents MarkRowAsHeaderRow1ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MarkRowAsHeaderRow2ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MarkRowToReceiveMnemonicsToolStripMenuItem As ToolStripMenuItem
End Class
End Namespace
