' Builds two lookup tables on the estimate form. Each table maps an Elegant.Ui ribbon Command to
' the form method that answers it: one table is for commands that are executed, the other for
' commands whose data changes. InitializeEventTables empties both dictionaries and then fills them
' with one Add per command, pairing the shared Command object from ApplicationCommands with a
' delegate created by AddressOf. Both dictionaries are fields of the form, so whatever this method
' puts in them stays visible to every other member of the class until it is cleared again. The two
' tables hold different delegate types, so where a command is registered depends on which
' signature its handler has.
Imports Elegant.Ui

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Maps each executable Command to the CommandExecutedEventHandler to run for it. Keys are
    ''' compared with the default equality comparer of Command, and a key can be stored only once,
    ''' so a command has at most one Executed handler in this table. The indexer throws
    ''' KeyNotFoundException for a command that was never added, so a lookup of an unregistered
    ''' command needs TryGetValue or ContainsKey.
    ''' </summary>
    Private ExecuteHandlers As Dictionary(Of Command, CommandExecutedEventHandler)
    ''' <summary>
    ''' Maps each Command whose data changes to a CommandDataEventHandler. It is a separate
    ''' dictionary from ExecuteHandlers because the two delegate types differ. Because the two
    ''' dictionaries are independent, the same Command could be a key in both without any conflict
    ''' between them.
    ''' </summary>
    Private DataChangedHandlers As Dictionary(Of Command, CommandDataEventHandler)

    ''' <summary>
    ''' Friend, so any code in the same assembly can rebuild the tables. Precondition: both
    ''' dictionary fields must already refer to instances. The first two statements call Clear on
    ''' them, so a Nothing field would raise NullReferenceException before a single handler was
    ''' registered.
    ''' </summary>
    Friend Sub InitializeEventTables()
        ' Clearing first makes the method repeatable. Dictionary.Add throws ArgumentException when
        ' the key already exists, so without these two lines a second call would fail on the very
        ' first Add, for InsertTask, and none of the later registrations would run. With the
        ' Clear, a second call ends with the same entries as the first.
        ExecuteHandlers.Clear()
        DataChangedHandlers.Clear()
        ' The twelve task-tree commands, from inserting a task down to the numbering rules, each
        ' get their own Executed handler. None of them is also added to DataChangedHandlers in
        ' this method, so they respond only through ExecuteHandlers.
        ExecuteHandlers.Add(ApplicationCommands.InsertTask, AddressOf InsertTask_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertSubTask, AddressOf InsertSubTask_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DeleteTaskOrBranch, AddressOf DeleteTaskOrBranch_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CutTaskOrBranch, AddressOf CutTaskOrBranch_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CopyTaskOrBranch, AddressOf CopyTaskOrBranch_Executed)
        ExecuteHandlers.Add(ApplicationCommands.PasteTaskOrBranch, AddressOf PasteTaskOrBranch_Executed)
        ' The three paste variants for tasks or branches are distinct keys bound to three distinct
        ' methods. A change to how one of them pastes leaves the other two unaffected.
        ExecuteHandlers.Add(ApplicationCommands.PasteTaskOrBranchSameLevel, AddressOf PasteTaskOrBranchSameLevel_Executed)
        ExecuteHandlers.Add(ApplicationCommands.PasteTaskOrBranchNextLevel, AddressOf PasteTaskOrBranchNextLevel_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DeleteWhereQuantityIsNull, AddressOf DeleteWhereQuantityIsNull_Executed)
        ExecuteHandlers.Add(ApplicationCommands.NumberCurrentBranch, AddressOf NumberCurrentBranch_Executed)
        ExecuteHandlers.Add(ApplicationCommands.NumberEntireEstimate, AddressOf NumberEntireEstimate_Executed)
        ' The key is NumberingRulesMain but the delegate points to NumberingRules_Executed, so
        ' searching for the handler by the command's name alone will not find it.
        ExecuteHandlers.Add(ApplicationCommands.NumberingRulesMain, AddressOf NumberingRules_Executed)
        ' Font family and size go into DataChangedHandlers, not ExecuteHandlers, so a dispatcher
        ' that consults only ExecuteHandlers will find no entry for either of them.
        DataChangedHandlers.Add(ApplicationCommands.FontFamily, AddressOf FontFamily_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.FontSize, AddressOf FontSize_DataChanged)
        ' Bold, Italic, Underline and StrikeThrough all share Button_DataChanged. The table itself
        ' records no difference between the four, so anything that varies by style has to be
        ' decided inside that one handler from what it is passed. Editing Button_DataChanged
        ' changes all four commands at once.
        DataChangedHandlers.Add(ApplicationCommands.Bold, AddressOf Button_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.Italic, AddressOf Button_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.Underline, AddressOf Button_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.StrikeThrough, AddressOf Button_DataChanged)
        ' Nine commands (the seven colour markers plus EraseMarker and ColorMarker) all map to
        ' ColorMarker_Executed. The table gives the handler no hint of which marker fired, so that
        ' method is the only place where the colours can be told apart. A new marker colour needs
        ' its own key added here as well.
        ExecuteHandlers.Add(ApplicationCommands.GreenMarker, AddressOf ColorMarker_Executed)
        ExecuteHandlers.Add(ApplicationCommands.YellowMarker, AddressOf ColorMarker_Executed)
        ExecuteHandlers.Add(ApplicationCommands.OrangeMarker, AddressOf ColorMarker_Executed)
        ExecuteHandlers.Add(ApplicationCommands.PurpleMarker, AddressOf ColorMarker_Executed)
        ExecuteHandlers.Add(ApplicationCommands.PinkMarker, AddressOf ColorMarker_Executed)
        ExecuteHandlers.Add(ApplicationCommands.BlueMarker, AddressOf ColorMarker_Executed)
        ExecuteHandlers.Add(ApplicationCommands.RedMarker, AddressOf ColorMarker_Executed)
        ExecuteHandlers.Add(ApplicationCommands.EraseMarker, AddressOf ColorMarker_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ColorMarker, AddressOf ColorMarker_Executed)
        ' All four horizontal alignment commands share HorAlignment_DataChanged. As with the font
        ' styles, the left, right, centre and justify cases are distinguished only inside that
        ' handler, never by this table.
        DataChangedHandlers.Add(ApplicationCommands.AlignCenter, AddressOf HorAlignment_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.AlignJustify, AddressOf HorAlignment_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.AlignLeft, AddressOf HorAlignment_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.AlignRight, AddressOf HorAlignment_DataChanged)
        ' ApplyFonts and ApplyPolice are two different keys with two different handlers, so each
        ' has to be registered and maintained on its own.
        ExecuteHandlers.Add(ApplicationCommands.ApplyFonts, AddressOf ApplyFonts_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ApplyPolice, AddressOf ApplyPolice_Executed)
        ' LastBorder is placed in DataChangedHandlers, while Border and MoreBorders further down
        ' are in ExecuteHandlers. Related commands do not necessarily share a table, so check
        ' which dictionary holds a command before looking it up. The handler name is spelled
        ' Lastborder_DataChanged and is used here as it stands.
        DataChangedHandlers.Add(ApplicationCommands.LastBorder, AddressOf Lastborder_DataChanged)
        ' The four merge commands each have their own Executed handler, so merging and unmerging
        ' are reached through separate delegates.
        ExecuteHandlers.Add(ApplicationCommands.MergeAndCenter, AddressOf MergeAndCenter_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CenterAcross, AddressOf CenterAcross_Executed)
        ExecuteHandlers.Add(ApplicationCommands.MergeCells, AddressOf MergeCells_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UnmergeCells, AddressOf UnmergeCells_Executed)
        ' The seven row-height, column-width and column-visibility commands each map one-to-one to
        ' an Executed handler with the matching name.
        ExecuteHandlers.Add(ApplicationCommands.RowHeight, AddressOf RowHeight_Executed)
        ExecuteHandlers.Add(ApplicationCommands.AutofitRowHeight, AddressOf AutofitRowHeight_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ColumnWidth, AddressOf ColumnWidth_Executed)
        ExecuteHandlers.Add(ApplicationCommands.AutofitColumnWidth, AddressOf AutofitColumnWidth_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DefaultWidth, AddressOf DefaultWidth_Executed)
        ExecuteHandlers.Add(ApplicationCommands.HideColumns, AddressOf HideColumns_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UnhideColumns, AddressOf UnhideColumns_Executed)
        ' LockUnlockCells is the only DataChanged entry in this run of cell-format commands. A
        ' lookup in ExecuteHandlers for it returns nothing.
        DataChangedHandlers.Add(ApplicationCommands.LockUnlockCells, AddressOf LockUnlockCells_DataChanged)
        ' The formatting dialogs and border commands are all Executed entries with one handler per
        ' command. FontLauncher and AlignmentLauncher are separate keys, distinct from the font
        ' and alignment DataChanged entries above.
        ExecuteHandlers.Add(ApplicationCommands.FormatCells, AddressOf FormatCells_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ConditionalFormat, AddressOf ConditionalFormat_Executed)
        ExecuteHandlers.Add(ApplicationCommands.FontLauncher, AddressOf FontLauncher_Executed)
        ExecuteHandlers.Add(ApplicationCommands.AlignmentLauncher, AddressOf AlignmentLauncher_Executed)
        ExecuteHandlers.Add(ApplicationCommands.Border, AddressOf Border_Executed)
        ExecuteHandlers.Add(ApplicationCommands.MoreBorders, AddressOf MoreBorders_Executed)
        ' Fourteen insert, delete and clear commands, each bound to a handler with the same name.
        ' InsertGeneral and DeleteGeneral are separate keys from the specific row, column and cell
        ' variants, so each needs its own delegate.
        ExecuteHandlers.Add(ApplicationCommands.InsertCells, AddressOf InsertCells_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertRowAfter, AddressOf InsertRowAfter_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertRowBefore, AddressOf InsertRowBefore_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertFirstRow, AddressOf InsertFirstRow_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertColumns, AddressOf InsertColumns_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertGeneral, AddressOf InsertGeneral_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertParent, AddressOf InsertParent_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DeleteCells, AddressOf DeleteCells_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DeleteRows, AddressOf DeleteRows_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DeleteColumns, AddressOf DeleteColumns_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DeleteGeneral, AddressOf DeleteGeneral_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DeleteParent, AddressOf DeleteParent_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ClearAll, AddressOf ClearAll_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ClearCellsContent, AddressOf ClearCellsContent_Executed)
        ' Both colour commands are DataChanged entries. The key PaintBackgrounLastColor and its
        ' handler carry the same spelling, which has to be matched exactly when the key is
        ' referenced from ApplicationCommands.
        DataChangedHandlers.Add(ApplicationCommands.LastFontColor, AddressOf LastFontColor_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.PaintBackgrounLastColor, AddressOf PaintBackgrounLastColor_DataChanged)
        ' Undo and Redo are registered separately from UndoMenu and RedoMenu, giving four
        ' independent delegates. Changing one of the menu handlers does not alter the plain button
        ' commands.
        ExecuteHandlers.Add(ApplicationCommands.Undo, AddressOf Undo_Executed)
        ExecuteHandlers.Add(ApplicationCommands.Redo, AddressOf Redo_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UndoMenu, AddressOf UndoMenu_Executed)
        ExecuteHandlers.Add(ApplicationCommands.RedoMenu, AddressOf RedoMenu_Executed)
        ' File-level commands (save, save as, close, print, preview, report and page setup) each
        ' get their own Executed handler.
        ExecuteHandlers.Add(ApplicationCommands.Save, AddressOf Save_Executed)
        ExecuteHandlers.Add(ApplicationCommands.SaveAs, AddressOf SaveAs_Executed)
        ExecuteHandlers.Add(ApplicationCommands.Close, AddressOf Close_Executed)
        ExecuteHandlers.Add(ApplicationCommands.Print, AddressOf Print_Executed)
        ExecuteHandlers.Add(ApplicationCommands.PrintPreview, AddressOf PrintPreview_Executed)
        ExecuteHandlers.Add(ApplicationCommands.PDFReport, AddressOf PDFReport_Executed)
        ExecuteHandlers.Add(ApplicationCommands.PageSetup, AddressOf PageSetup_Executed)
        ' The clipboard commands keep cells and rows apart: CutCells and CutRows, CopyCells and
        ' CopyRows, PasteCells and PasteRows are six different keys and methods, and PasteSpecial
        ' is a seventh.
        ExecuteHandlers.Add(ApplicationCommands.CutCells, AddressOf CutCells_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CutRows, AddressOf CutRows_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CopyCells, AddressOf CopyCells_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CopyRows, AddressOf CopyRows_Executed)
        ExecuteHandlers.Add(ApplicationCommands.PasteCells, AddressOf PasteCells_Executed)
        ExecuteHandlers.Add(ApplicationCommands.PasteRows, AddressOf PasteRows_Executed)
        ExecuteHandlers.Add(ApplicationCommands.PasteSpecial, AddressOf PasteSpecial_Executed)
        ExecuteHandlers.Add(ApplicationCommands.Glossary, AddressOf Glossary_Executed)
        ' Visual Basic identifiers are case-insensitive, so AddressOf Refresh_executed here and
        ' GetVAlue_Executed two lines below bind to their methods whatever casing those methods
        ' are declared with.
        ExecuteHandlers.Add(ApplicationCommands.Refresh, AddressOf Refresh_executed)
        ExecuteHandlers.Add(ApplicationCommands.ComputeAll, AddressOf ComputeAll_Executed)
        ExecuteHandlers.Add(ApplicationCommands.GetValue, AddressOf GetVAlue_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ComputeCosts, AddressOf ComputeCosts_Executed)
        ' The three option and forced-value toggles are DataChanged entries, unlike the
        ' RemoveForced and ForceAllSellingPrices commands that follow, which are Executed.
        DataChangedHandlers.Add(ApplicationCommands.SetResetOption, AddressOf SetResetOption_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.SetUnitTotal, AddressOf SetUnitTotal_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.SetResetForced, AddressOf SetResetForced_DataChanged)
        ' Six commands for removing forced values or options and for forcing all selling prices.
        ' Each has its own handler, with separate WBS, incidence and minutes variants.
        ExecuteHandlers.Add(ApplicationCommands.RemoveForcedInBoq, AddressOf RemoveForcedInBoq_Executed)
        ExecuteHandlers.Add(ApplicationCommands.RemoveForcedInDetails, AddressOf RemoveForcedInDetails_Executed)
        ExecuteHandlers.Add(ApplicationCommands.RemoveAllOptions, AddressOf RemoveAllOptions_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ForceAllSellingPricesWBS, AddressOf ForceAllSellingPricesWBS_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ForceAllSellingPricesIncidence, AddressOf ForceAllSellingPricesIncidence_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ForceAllSellingPricesMinutes, AddressOf ForceAllSellingPricesMinutes_Executed)
        ' The whole-estimate breakdown and the selection breakdown are distinct keys with distinct
        ' handlers.
        ExecuteHandlers.Add(ApplicationCommands.BreakdownEntireEstimate, AddressOf BreakdownEntireEstimate_Executed)
        ExecuteHandlers.Add(ApplicationCommands.BreakdownSelection, AddressOf BreakdownSelection_Executed)
        ' Ten spreadsheet export, update and import commands, each with its own handler. The
        ' plain, complete, with-formulas and formulas-only export variants are four separate keys,
        ' so a change to one export path does not carry over to the others.
        ExecuteHandlers.Add(ApplicationCommands.ExportToExcel, AddressOf ExportToExcel_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ExportReportToExcel, AddressOf ExportReportToExcel_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ExportToExcelComplete, AddressOf ExportToExcelComplete_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ExportToExcelWithFormulas, AddressOf ExportToExcelWithFormulas_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ExportToExcelFormulas, AddressOf ExportToExcelFormulas_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UpdateFromExcel, AddressOf UpdateFromExcel_Executed)
        ExecuteHandlers.Add(ApplicationCommands.EditUnderExcel, AddressOf EditUnderExcel_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ReImportFromExcel, AddressOf ReImportFromExcel_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ImportFromExcel, AddressOf ImportFromExcel_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UpdateWithNewBoQ, AddressOf UpdateWithNewBoQ_Executed)
        ' Commands for re-importing from a word-processing document and for editing or creating an
        ' external document, each bound one-to-one.
        ExecuteHandlers.Add(ApplicationCommands.ReImportFromWord, AddressOf ReImportFromWord_Executed)
        ExecuteHandlers.Add(ApplicationCommands.EditExternalDocument, AddressOf EditExternalDocument_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CreateExternalDocument, AddressOf CreateExternalDocument_Executed)
        ' The workbook-creation keys are not all one-to-one. CreateInWBSWorkbook is bound to
        ' CreateInRowWorkbook_Executed, so that method runs for both keys, while
        ' CreateInMinutesWorkbook has its own handler. Editing CreateInRowWorkbook_Executed
        ' therefore affects both commands.
        ExecuteHandlers.Add(ApplicationCommands.CreateWorkbook, AddressOf CreateWorkbook_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CreateInRowWorkbook, AddressOf CreateInRowWorkbook_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CreateInMinutesWorkbook, AddressOf CreateInMinutesWorkbook_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CreateInWBSWorkbook, AddressOf CreateInRowWorkbook_Executed)
        ExecuteHandlers.Add(ApplicationCommands.EditInRowWorkbook, AddressOf EditInRowWorkbook_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DeleteInRowWorkbook, AddressOf DeleteInRowWorkbook_Executed)
        ' The five in-row document commands (create, edit, delete, import, export) each have their
        ' own Executed handler.
        ExecuteHandlers.Add(ApplicationCommands.CreateInRowDocument, AddressOf CreateInRowDocument_Executed)
        ExecuteHandlers.Add(ApplicationCommands.EditInRowDocument, AddressOf EditInRowDocument_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DeleteInRowDocument, AddressOf DeleteInRowDocument_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ImportInRowDocument, AddressOf ImportInRowDocument_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ExportInRowDocument, AddressOf ExportInRowDocument_Executed)
        ' The technical-document commands and MergeFields follow, each registered once in
        ' ExecuteHandlers.
        ExecuteHandlers.Add(ApplicationCommands.NewTechnicalDocument, AddressOf NewTechnicalDocument_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ShowTechnicalDocument, AddressOf ShowTechnicalDocument_Executed)
        ExecuteHandlers.Add(ApplicationCommands.RefreshTechnicalDocument, AddressOf RefreshTechnicalDocument_Executed)
        ExecuteHandlers.Add(ApplicationCommands.MergeFields, AddressOf MergeFields_Executed)
        ' Database, web-update, remote-site, discount and rebate commands, one handler per key.
        ExecuteHandlers.Add(ApplicationCommands.OpenAllDatabases, AddressOf OpenAllDatabases_Executed)
        ExecuteHandlers.Add(ApplicationCommands.OpenSourceOfRow, AddressOf OpenSourceOfRow_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UpdateOverTheWeb, AddressOf UpdateOverTheWeb_Executed)
        ExecuteHandlers.Add(ApplicationCommands.SetRemoteSite, AddressOf SetRemoteSite_Executed)
        ExecuteHandlers.Add(ApplicationCommands.OpenDiscountsList, AddressOf OpenDiscountsList_Executed)
        ExecuteHandlers.Add(ApplicationCommands.SetRebatesContext, AddressOf SetRebatesContext_Executed)
        ' Article and set recording or updating commands. UpdateRows is a different key from
        ' UpdateRowsWhole, which is registered further down.
        ExecuteHandlers.Add(ApplicationCommands.RecordArticles, AddressOf RecordArticles_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UpdateArticles, AddressOf UpdateArticles_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UpdateRows, AddressOf UpdateRows_Executed)
        ExecuteHandlers.Add(ApplicationCommands.RecordSet, AddressOf RecordSet_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UpdateSet, AddressOf UpdateSet_Executed)
        ' DropDownInsertReference and InsertReference share InsertReference_Executed, so the
        ' dropdown and the plain button run the same method. The from-estimate and prefix variants
        ' each have a handler of their own.
        ExecuteHandlers.Add(ApplicationCommands.DropDownInsertReference, AddressOf InsertReference_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertReference, AddressOf InsertReference_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertReferenceFromEstimate, AddressOf InsertReferenceFromEstimate_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertReferenceUsingAPrefix, AddressOf InsertReferenceUsingAPrefix_Executed)
        ' BoQSpacing is the last Executed entry before the view toggles.
        ExecuteHandlers.Add(ApplicationCommands.BoQSpacing, AddressOf BoQSpacing_Executed)
        ' Twelve view toggles, from ShowAllRows through ShowColorMarks, all registered as
        ' DataChanged with one handler each. None of them appears in ExecuteHandlers in this
        ' method.
        DataChangedHandlers.Add(ApplicationCommands.ShowAllRows, AddressOf ShowAllRows_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.ShowFirstRows, AddressOf ShowFirstRows_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.ShowTotalRows, AddressOf ShowTotalRows_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.Gridlines, AddressOf Gridlines_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.ShowDescription, AddressOf ShowDescription_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.GroupDetails, AddressOf GroupDetails_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.Headers, AddressOf Headers_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.FormulaBar, AddressOf FormulaBar_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.ShowVAT, AddressOf ShowVAT_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.HatInNomenclatures, AddressOf HatInNomenclatures_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.ShowBottomView, AddressOf ShowBottomView_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.ShowColorMarks, AddressOf ShowColorMarks_DataChanged)
        ' Estimate setup and maintenance commands, each bound to a handler of the same name.
        ExecuteHandlers.Add(ApplicationCommands.SetDetails, AddressOf SetDetails_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ResetProfile, AddressOf ResetProfile_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CreateTestEstimate, AddressOf CreateTestEstimate_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DeclareEstimate, AddressOf DeclareEstimate_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ReindexEstimate, AddressOf ReindexEstimate_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CompactEstimate, AddressOf CompactEstimate_Executed)
        ExecuteHandlers.Add(ApplicationCommands.RepairEstimate, AddressOf RepairEstimate_Executed)
        ExecuteHandlers.Add(ApplicationCommands.GetSettingsFromOtherEstimate, AddressOf GetSettingsFromOtherEstimate_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ClearEstimate, AddressOf ClearEstimate_Executed)
        ' Encrypt is a DataChanged entry placed among Executed ones, so it is found only in
        ' DataChangedHandlers.
        DataChangedHandlers.Add(ApplicationCommands.Encrypt, AddressOf Encrypt_DataChanged)
        ExecuteHandlers.Add(ApplicationCommands.ToEstimate, AddressOf ToEstimate_Executed)
        ' The three freeze commands are separate keys with separate handlers, so panes, left
        ' columns and top rows are frozen through different methods.
        ExecuteHandlers.Add(ApplicationCommands.FreezePanes, AddressOf FreezePanes_Executed)
        ExecuteHandlers.Add(ApplicationCommands.FreezeLeftColumns, AddressOf FreezeLeftColumns_Executed)
        ExecuteHandlers.Add(ApplicationCommands.FreezeTopRows, AddressOf FreezeTopRows_Executed)
        ' Five nomenclature settings (group, sort, filter, colour, mode) are DataChanged entries,
        ' while NomenclaturesTask below them is an Executed entry.
        DataChangedHandlers.Add(ApplicationCommands.NomenclaturesGroupBy, AddressOf NomenclaturesGroupBy_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.NomenclaturesSortBy, AddressOf NomenclaturesSortBy_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.NomenclaturesFilter, AddressOf NomenclaturesFilter_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.NomenclaturesColor, AddressOf NomenclaturesColor_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.NomenclaturesMode, AddressOf NomenclaturesMode_DataChanged)
        ExecuteHandlers.Add(ApplicationCommands.NomenclaturesTask, AddressOf NomenclaturesTask_Executed)
        ' Language display and branch expand or collapse commands, each with its own handler.
        ExecuteHandlers.Add(ApplicationCommands.ShowLanguage, AddressOf ShowLanguage_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ExpandAllBranches, AddressOf ExpandAllBranches_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CollapseBranches, AddressOf CollapseBranches_Executed)
        ' Find, Replace and the three bookmark commands map one-to-one to their handlers.
        ExecuteHandlers.Add(ApplicationCommands.Find, AddressOf Find_Executed)
        ExecuteHandlers.Add(ApplicationCommands.Replace, AddressOf Replace_Executed)
        ExecuteHandlers.Add(ApplicationCommands.AddBookmark, AddressOf AddBookmark_Executed)
        ExecuteHandlers.Add(ApplicationCommands.RemoveBookmark, AddressOf RemoveBookmark_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ListBookmark, AddressOf ListBookmark_Executed)
        ' Column-structure commands covering adding, pasting, deleting, cutting and moving
        ' selected columns. Moving right and moving left are two keys with two handlers.
        ExecuteHandlers.Add(ApplicationCommands.AddColumns, AddressOf AddColumns_Executed)
        ExecuteHandlers.Add(ApplicationCommands.AddReturnColumn, AddressOf AddReturnColumn_Executed)
        ExecuteHandlers.Add(ApplicationCommands.AddSetOfFields, AddressOf AddSetOfFields_Executed)
        ExecuteHandlers.Add(ApplicationCommands.PasteColumn, AddressOf PasteColumn_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DeleteSelectedColumns, AddressOf DeleteSelectedColumns_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CutSelectedColumns, AddressOf CutSelectedColumns_Executed)
        ExecuteHandlers.Add(ApplicationCommands.MoveSelectedColumnRight, AddressOf MoveSelectedColumnRight_Executed)
        ExecuteHandlers.Add(ApplicationCommands.MoveSelectedColumnLeft, AddressOf MoveSelectedColumnLeft_Executed)
        ' Layout and column-title commands, followed by three field-manager commands with separate
        ' general, WBS and minutes handlers.
        ExecuteHandlers.Add(ApplicationCommands.DefaultLayout, AddressOf DefaultLayout_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DefaultColumnTitles, AddressOf DefaultColumnTitles_Executed)
        ExecuteHandlers.Add(ApplicationCommands.SaveColumnLayout, AddressOf SaveColumnLayout_Executed)
        ExecuteHandlers.Add(ApplicationCommands.LoadColumnLayout, AddressOf LoadColumnLayout_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ResetColumnLayout, AddressOf ResetColumnLayout_Executed)
        ExecuteHandlers.Add(ApplicationCommands.FieldsManager, AddressOf FieldsManager_Executed)
        ExecuteHandlers.Add(ApplicationCommands.WBSFieldsManager, AddressOf WBSFieldsManager_Executed)
        ExecuteHandlers.Add(ApplicationCommands.MinutesFieldsManager, AddressOf MinutesFieldsManager_Executed)
        ' EditMode is a DataChanged entry, while Permissions next to it is Executed.
        DataChangedHandlers.Add(ApplicationCommands.EditMode, AddressOf EditMode_DataChanged)
        ExecuteHandlers.Add(ApplicationCommands.Permissions, AddressOf Permissions_Executed)
        ' InsertFreeField and the seven InsertSpecialColumn commands each get a handler of their
        ' own, so every special column type is reached by its own delegate.
        ExecuteHandlers.Add(ApplicationCommands.InsertFreeField, AddressOf InsertFreeField_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertSpecialColumnDocument, AddressOf InsertSpecialColumnDocument_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertSpecialColumnWorkbook, AddressOf InsertSpecialColumnWorkbook_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertSpecialColumnLanguages, AddressOf InsertSpecialColumnLanguages_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertSpecialColumnMergeID, AddressOf InsertSpecialColumnMergeID_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertSpecialColumnMergingDate, AddressOf InsertSpecialColumnMergingDate_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertSpecialColumnOwner, AddressOf InsertSpecialColumnOwner_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertSpecialColumnSourceFile, AddressOf InsertSpecialColumnSourceFile_Executed)
        ' Global-variable, name and whole-estimate update commands, each with a single handler.
        ' UpdateRowsWhole is a separate key from the UpdateRows entry above.
        ExecuteHandlers.Add(ApplicationCommands.ViewGlobalVariables, AddressOf ViewGlobalVariables_Executed)
        ExecuteHandlers.Add(ApplicationCommands.EditGlobalVariables, AddressOf EditGlobalVariables_Executed)
        ExecuteHandlers.Add(ApplicationCommands.RemovePMPVariables, AddressOf RemovePMPVariables_Executed)
        ExecuteHandlers.Add(ApplicationCommands.PasteName, AddressOf PasteName_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ManageNames, AddressOf ManageNames_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UpdateWholeEstimate, AddressOf UpdateWholeEstimate_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UpdateRowsWhole, AddressOf UpdateRowsWhole_Executed)
        ExecuteHandlers.Add(ApplicationCommands.WriteVariable, AddressOf WriteVariable_Executed)
        ' Compensation-row and scenario commands, registered one-to-one in ExecuteHandlers.
        ExecuteHandlers.Add(ApplicationCommands.SetCompensationRow, AddressOf SetCompensationRow_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ReachCompensationRow, AddressOf ReachCompensationRow_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ApplyScenario, AddressOf ApplyScenario_Executed)
        ExecuteHandlers.Add(ApplicationCommands.EditScenarios, AddressOf EditScenarios_Executed)
        ' CreateStandardLink is a DataChanged entry, while the other link commands after it are
        ' Executed. Link creation and link removal therefore live in different dictionaries.
        DataChangedHandlers.Add(ApplicationCommands.CreateStandardLink, AddressOf CreateStandardLink_DataChanged)
        ExecuteHandlers.Add(ApplicationCommands.AutoCreateLinks, AddressOf AutoCreateLinks_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DeleteLink, AddressOf DeleteLink_Executed)
        ExecuteHandlers.Add(ApplicationCommands.RemoveAllLinks, AddressOf RemoveAllLinks_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DisplayLinks, AddressOf DisplayLinks_Executed)
        ' AssignParent and ShowSharingColumns are DataChanged entries interleaved with the
        ' Executed user-management and file-creation commands.
        DataChangedHandlers.Add(ApplicationCommands.AssignParent, AddressOf AssignParent_DataChanged)
        ExecuteHandlers.Add(ApplicationCommands.UserManagement, AddressOf UserManagement_Executed)
        DataChangedHandlers.Add(ApplicationCommands.ShowSharingColumns, AddressOf ShowSharingColumns_DataChanged)
        ExecuteHandlers.Add(ApplicationCommands.CreateFileFor, AddressOf CreateFileFor_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CreateFileForParent, AddressOf CreateFileForParent_Executed)
        ' The key is UnLockFile and the handler is UnlockFile_DataChanged. Because Visual Basic
        ' ignores case in identifiers, the differing capitalisation does not affect binding.
        DataChangedHandlers.Add(ApplicationCommands.UnLockFile, AddressOf UnlockFile_DataChanged)
        ' Data-import, settings-import and management-database commands, one handler each.
        ExecuteHandlers.Add(ApplicationCommands.ImportDataFrom, AddressOf ImportDataFrom_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ImportSettings, AddressOf ImportSettings_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UpdateManagementDatabase, AddressOf UpdateManagementDatabase_Executed)
        ' Commands that exchange data with external tools. Each import, export, settings, website
        ' or viewer action is a separate key with its own handler, so every tool's operations can
        ' be changed independently.
        ExecuteHandlers.Add(ApplicationCommands.EditUnderTruePlanning, AddressOf EditUnderTruePlanning_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ImportFromTruePlanning, AddressOf ImportFromTruePlanning_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ExportToTruePlanning, AddressOf ExportToTruePlanning_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ImportFromAutoCad, AddressOf ImportFromAutoCad_Executed)
        ExecuteHandlers.Add(ApplicationCommands.SettingsAutoCad, AddressOf SettingsAutoCad_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ImportFromRapsodie, AddressOf ImportFromRapsodie_Executed)
        ExecuteHandlers.Add(ApplicationCommands.SettingsRapsodie, AddressOf SettingsRapsodie_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ImportFromSpigao, AddressOf ImportFromSpigao_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ExportToSpigao, AddressOf ExportToSpigao_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DownloadAndInstallSpigao, AddressOf DownloadAndInstallSpigao_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UserSettingsSpigao, AddressOf UserSettingsSpigao_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ImportLocalSpigaoProject, AddressOf ImportLocalSpigaoProject_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ViewSelectionInSPIGAOBOQ, AddressOf ViewSelectionInSPIGAOBOQ_Executed)
        ExecuteHandlers.Add(ApplicationCommands.AboutSPIGAO, AddressOf AboutSPIGAO_Executed)
        ExecuteHandlers.Add(ApplicationCommands.View360SPIGAO, AddressOf View360SPIGAO_Executed)
        ExecuteHandlers.Add(ApplicationCommands.OpenFolderSPIGAO, AddressOf OpenFolderSPIGAO_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ImportFromVecteurPlus, AddressOf ImportFromVecteurPlus_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ExportToVecteurPlus, AddressOf ExportToVecteurPlus_Executed)
        ExecuteHandlers.Add(ApplicationCommands.VecteurPlusWebSite, AddressOf VecteurPlusWebSite_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ImportFromElecCalc, AddressOf ImportFromElecCalc_Executed)
        ExecuteHandlers.Add(ApplicationCommands.SettingsElecCalc, AddressOf SettingsElecCalc_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ImportFromXLPro3, AddressOf ImportFromXLPro3_Executed)
        ExecuteHandlers.Add(ApplicationCommands.SettingsXLPro3, AddressOf SettingsXLPro3_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ReimportTruePlanning, AddressOf ReimportTruePlanning_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ImplementTopDownColumn, AddressOf ImplementTopDownColumn_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DeleteTPViewerInfo, AddressOf DeleteTPViewerInfo_Executed)
        ' Contract-database, report and request commands, each bound to a handler named after its
        ' key.
        ExecuteHandlers.Add(ApplicationCommands.BuildContractDatabase, AddressOf BuildContractDatabase_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ButtonViewReports, AddressOf ButtonViewReports_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ButtonReportDesigner, AddressOf ButtonReportDesigner_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ButtonReportingEngine, AddressOf ButtonReportingEngine_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ButtonCreateDataSource, AddressOf ButtonCreateDataSource_Executed)
        ExecuteHandlers.Add(ApplicationCommands.RequestEditor, AddressOf RequestEditor_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ExecuteRequest, AddressOf ExecuteRequest_Executed)
        ' Macro editing, running and event management, followed by ten user macro slots.
        ' UserMacro1 through UserMacro10 each map to their own numbered handler, so adding an
        ' eleventh slot needs both a new key and a new Add here.
        ExecuteHandlers.Add(ApplicationCommands.EditMacro, AddressOf EditMacro_Executed)
        ExecuteHandlers.Add(ApplicationCommands.OpenQDVMacro, AddressOf OpenQDVMacro_Executed)
        ExecuteHandlers.Add(ApplicationCommands.RunMacro, AddressOf RunMacro_Executed)
        ExecuteHandlers.Add(ApplicationCommands.EventsManagement, AddressOf EventsManagement_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UserMacro1, AddressOf UserMacro1_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UserMacro2, AddressOf UserMacro2_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UserMacro3, AddressOf UserMacro3_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UserMacro4, AddressOf UserMacro4_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UserMacro5, AddressOf UserMacro5_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UserMacro6, AddressOf UserMacro6_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UserMacro7, AddressOf UserMacro7_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UserMacro8, AddressOf UserMacro8_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UserMacro9, AddressOf UserMacro9_Executed)
        ExecuteHandlers.Add(ApplicationCommands.UserMacro10, AddressOf UserMacro10_Executed)
        ' Zoom and today-centering commands are Executed entries. The two SetZoomTo commands that
        ' follow are DataChanged entries.
        ExecuteHandlers.Add(ApplicationCommands.ZoomIn, AddressOf ZoomIn_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ZoomOut, AddressOf ZoomOut_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ZoomToFit, AddressOf ZoomToFit_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CenterToday, AddressOf CenterToday_Executed)
        DataChangedHandlers.Add(ApplicationCommands.SetZoomToGranularity, AddressOf SetZoomToGranularity_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.SetZoomToMinute, AddressOf SetZoomToMinute_DataChanged)
        ' Scheduling commands covering calendar setting, project import and export, image,
        ' settings, XML and insert or delete in the chart, each with its own handler.
        ExecuteHandlers.Add(ApplicationCommands.SetGanttASAP, AddressOf SetGanttASAP_Executed)
        ExecuteHandlers.Add(ApplicationCommands.SetCalendar, AddressOf SetCalendar_Executed)
        ExecuteHandlers.Add(ApplicationCommands.MSProject, AddressOf MSProject_Executed)
        ExecuteHandlers.Add(ApplicationCommands.GanttImage, AddressOf GanttImage_Executed)
        ExecuteHandlers.Add(ApplicationCommands.GanttSettings, AddressOf GanttSettings_Executed)
        ExecuteHandlers.Add(ApplicationCommands.GanttXML, AddressOf GanttXML_Executed)
        ExecuteHandlers.Add(ApplicationCommands.DeleteInGantt, AddressOf DeleteInGantt_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertGroupInGantt, AddressOf InsertGroupInGantt_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InsertTaskInGantt, AddressOf InsertTaskInGantt_Executed)
        ' SelectAll and InverseSelection are separate keys and methods, placed between the chart
        ' commands.
        ExecuteHandlers.Add(ApplicationCommands.SelectAll, AddressOf SelectAll_Executed)
        ExecuteHandlers.Add(ApplicationCommands.InverseSelection, AddressOf InverseSelection_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ExportMSProject, AddressOf ExportMSProject_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ImportMSProject, AddressOf ImportMSProject_Executed)
        ExecuteHandlers.Add(ApplicationCommands.GanttAdjustResources, AddressOf GanttAdjustResources_Executed)
        ' Five curve-mode and curve-selection settings are DataChanged entries. The curve actions
        ' after them are Executed, and SetCurve is bound to a handler spelled Setcurve_Executed.
        DataChangedHandlers.Add(ApplicationCommands.Manual, AddressOf Manual_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.ManualAided, AddressOf ManualAided_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.AutomaticWithCurve, AddressOf AutomaticWithCurve_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.PropagateFormula, AddressOf PropagateFormula_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.SelectCurve, AddressOf SelectCurve_DataChanged)
        ExecuteHandlers.Add(ApplicationCommands.RemoveCurve, AddressOf RemoveCurve_Executed)
        ExecuteHandlers.Add(ApplicationCommands.SetCurve, AddressOf Setcurve_Executed)
        ExecuteHandlers.Add(ApplicationCommands.SetDistributionCurve, AddressOf SetDistributionCurve_Executed)
        ExecuteHandlers.Add(ApplicationCommands.CashFlowCurve, AddressOf CashFlowCurve_Executed)
        ' The last group of Executed commands, from arranging items to changing the user profile.
        ' When the final Add returns, both dictionaries hold exactly the pairs listed in this
        ' method, because they were emptied at the start and nothing else in the method touches
        ' them in between.
        ExecuteHandlers.Add(ApplicationCommands.ArrangeItems, AddressOf ArrangeItems_Executed)
        ExecuteHandlers.Add(ApplicationCommands.EditSelection, AddressOf EditSelection_Executed)
        ExecuteHandlers.Add(ApplicationCommands.AdjustQuantities, AddressOf AdjustQuantities_Executed)
        ExecuteHandlers.Add(ApplicationCommands.SelectProgressVersion, AddressOf SelectProgressVersion_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ChangeUserProfile, AddressOf ChangeUserProfile_Executed)
    End Sub

End Class
End Namespace
