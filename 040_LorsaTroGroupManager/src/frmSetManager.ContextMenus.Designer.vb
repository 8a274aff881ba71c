Partial Class frmSetManager
    Inherits System.Windows.Forms.Form

    Friend WithEvents ArticlesMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ShapeMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShapeExplorerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FieldManagerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DefineAsInputFieldToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UndefineAsInputFieldToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DefineAsOutputFieldToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ManageFieldsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertControlToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListboxToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SpinnerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DefineNameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChartExplorerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ChartToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertSheetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RenameSheetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveSheetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DeleteSheetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SetVisibleAreaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuSetsHeaders As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents InsertColumnToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveColumnToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CutColumnToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteColumnsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnWidthToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveColumnLeftToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveColumnRightToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DefaultColumnsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DefaultColumnTitlesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SortToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator21 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FieldManagerMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteSpecialToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FormulaBar1 As SpreadsheetGear.Windows.Forms.FormulaBar
    Friend WithEvents Panel4 As Elegant.Ui.Panel
    Private WithEvents btnIns As Elegant.Ui.Button

End Class
