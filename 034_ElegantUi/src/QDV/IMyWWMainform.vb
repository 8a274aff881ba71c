Imports SpreadsheetGear
Imports KS.Gantt

Namespace Global.LorsaTro.Common

    ''' <summary>
    ''' What the spreadsheet views and the licence check need from the main window: the status bar
    ''' figures of the selection, the format painter, the copy and paste shortcuts, the undo and redo
    ''' menus, the print objects and the running edition. The main window implements it; it is
    ''' declared here because its print members take the main window's own callback types.
    ''' </summary>
    Public Interface IMyWWMainform
        WriteOnly Property SelectionAvg As String
        WriteOnly Property SelectionCount As String
        WriteOnly Property SelectionSum As String
        ReadOnly Property FormatPainter As Elegant.Ui.Command
        Property PrinterName As String
        Property Version As LicenseVersion.QDV7Versions
        ReadOnly Property CurrentQDVModule As QDAPI.CommonFunctions.EQDVModule

        Function IsUserSheet(Sheet As IWorksheet) As Boolean
        Sub AddCopyPasteShortcuts()
        Sub RemoveCopyPasteShortcuts(AlsoDisableRibbon As Boolean)
        Sub FillUndoMenu(UndoButtons As List(Of Elegant.Ui.Button))
        Sub FillRedoMenu(RedoButtons As List(Of Elegant.Ui.Button))
        Sub AddPrintObject(Name As String, estimate As QDAPI.Estimate, Optional worksheet As IWorksheet = Nothing, Optional GetWorkSheetCallBack As Elegant.Ui.MainForm.GetWorkSheet = Nothing, Optional StorePageSettingsCallBack As Elegant.Ui.MainForm.StorePageSettings = Nothing, Optional GetPageSettingsCallBack As Elegant.Ui.MainForm.GetPageSettings = Nothing, Optional AllowPathInHeaders As Boolean = True, Optional AutoPreviewAllowedCallback As Elegant.Ui.MainForm.AutoPreviewAllowed = Nothing)
        Sub AddPrintablesObject(Name As String, Printables As List(Of IPrintable))
        Sub AddPrintGanttObject(Name As String, estimate As QDAPI.Estimate, Gantt As Gantt, Optional StorePageSettingsCallBack As Elegant.Ui.MainForm.StorePageSettings = Nothing, Optional GetPageSettingsCallBack As Elegant.Ui.MainForm.GetPageSettings = Nothing)
        Sub RemovePrintObject(Name As String, Optional worksheet As IWorksheet = Nothing)
        Sub RemoveAllPrintObjects()
        Sub SelectCurrentPrintObject(Name As String)
    End Interface

End Namespace
