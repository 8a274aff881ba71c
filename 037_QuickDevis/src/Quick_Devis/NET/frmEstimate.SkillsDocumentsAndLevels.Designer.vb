Namespace Quick_Devis.NET
Partial Class frmEstimate
    Inherits System.Windows.Forms.Form

    Friend WithEvents SortDescendingToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ContextMenuSkills As ContextMenuStrip
    Friend WithEvents AddSkillToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RemoveSkillToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents SortAscendingToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents SortDescendingToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorDocuments As ToolStripSeparator
    Friend WithEvents DocumentHandlingToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteDocumentsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpenDocumentToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ExportDocumentToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ImportDocumentToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ArrangeItemsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator58 As ToolStripSeparator
    Friend WithEvents ShowAllVersionsToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents SaveGanttTimer As System.Windows.Forms.Timer
    Friend WithEvents SaveOverheadTimer As System.Windows.Forms.Timer
    Friend WithEvents SaveWBSTimer As System.Windows.Forms.Timer
    Friend WithEvents TreeToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Level0ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Level1ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Level2ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Level3ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Level4ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Level5ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Level6ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Level7ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Panel8 As Panel
    Friend WithEvents pbxLevel1 As PictureBox
    Friend WithEvents pbxLevel8 As PictureBox
    Friend WithEvents pbxLevel7 As PictureBox
    Friend WithEvents pbxLevel6 As PictureBox
    Friend WithEvents pbxLevel5 As PictureBox
    Friend WithEvents pbxLevel4 As PictureBox
    Friend WithEvents pbxLevel3 As PictureBox
    Friend WithEvents pbxLevel2 As PictureBox
    Friend WithEvents GoToColumnToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents GoToColumnToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator59 As ToolStripSeparator
    Friend WithEvents BoqConditionalFormatToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TaskSelectionForNomenclatureMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator60 As ToolStripSeparator
End Class
End Namespace
